Partial Public Class AgentPreferences
    Inherits Global.System.Data.DataSet
    
    Partial Public Class EnergyProfileDataTable
        Inherits Global.System.Data.TypedTableBase(Of EnergyProfileRow)
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Overloads Function AddEnergyProfileRow(ByVal AssetTypeStatus As String, ByVal HoursPerDay As Short, ByVal AdditionalMinutes As Short, ByVal DaysPerYear As Short, ByVal EnergyPrice As Double, ByVal MonthlyDemand As Double, ByVal PeakDemandMonths As Single) As EnergyProfileRow
            Dim rowEnergyProfileRow As EnergyProfileRow = CType(Me.NewRow,EnergyProfileRow)
            Dim columnValuesArray() As Object = New Object() {AssetTypeStatus, HoursPerDay, AdditionalMinutes, DaysPerYear, EnergyPrice, MonthlyDemand, PeakDemandMonths}
            rowEnergyProfileRow.ItemArray = columnValuesArray
            Me.Rows.Add(rowEnergyProfileRow)
            Return rowEnergyProfileRow
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As EnergyProfileDataTable = CType(MyBase.Clone,EnergyProfileDataTable)
            cln.InitVars
            Return cln
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New EnergyProfileDataTable()
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Friend Sub InitVars()
            Me.columnAssetTypeStatus = MyBase.Columns("AssetTypeStatus")
            Me.columnHoursPerDay = MyBase.Columns("HoursPerDay")
            Me.columnAdditionalMinutes = MyBase.Columns("AdditionalMinutes")
            Me.columnDaysPerYear = MyBase.Columns("DaysPerYear")
            Me.columnEnergyPrice = MyBase.Columns("EnergyPrice")
            Me.columnMonthlyDemand = MyBase.Columns("MonthlyDemand")
            Me.columnPeakDemandMonths = MyBase.Columns("PeakDemandMonths")
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Private Sub InitClass()
            Me.columnAssetTypeStatus = New Global.System.Data.DataColumn("AssetTypeStatus", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnAssetTypeStatus)
            Me.columnHoursPerDay = New Global.System.Data.DataColumn("HoursPerDay", GetType(Short), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnHoursPerDay)
            Me.columnAdditionalMinutes = New Global.System.Data.DataColumn("AdditionalMinutes", GetType(Short), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnAdditionalMinutes)
            Me.columnDaysPerYear = New Global.System.Data.DataColumn("DaysPerYear", GetType(Short), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnDaysPerYear)
            Me.columnEnergyPrice = New Global.System.Data.DataColumn("EnergyPrice", GetType(Double), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnEnergyPrice)
            Me.columnMonthlyDemand = New Global.System.Data.DataColumn("MonthlyDemand", GetType(Double), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnMonthlyDemand)
            Me.columnPeakDemandMonths = New Global.System.Data.DataColumn("PeakDemandMonths", GetType(Single), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnPeakDemandMonths)
            Me.columnAssetTypeStatus.AllowDBNull = false
            Me.columnAssetTypeStatus.DefaultValue = CType("default",String)
            Me.columnHoursPerDay.AllowDBNull = false
            Me.columnHoursPerDay.DefaultValue = CType(24,Short)
            Me.columnAdditionalMinutes.AllowDBNull = false
            Me.columnAdditionalMinutes.DefaultValue = CType(0,Short)
            Me.columnDaysPerYear.AllowDBNull = false
            Me.columnDaysPerYear.DefaultValue = CType(365,Short)
            Me.columnEnergyPrice.AllowDBNull = false
            Me.columnEnergyPrice.DefaultValue = CType(0,Double)
            Me.columnMonthlyDemand.AllowDBNull = false
            Me.columnMonthlyDemand.DefaultValue = CType(0,Double)
            Me.columnPeakDemandMonths.AllowDBNull = false
            Me.columnPeakDemandMonths.DefaultValue = CType(0,Single)
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Function NewEnergyProfileRow() As EnergyProfileRow
            Return CType(Me.NewRow,EnergyProfileRow)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New EnergyProfileRow(builder)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(EnergyProfileRow)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Protected Overrides Sub OnRowChanged(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanged(e)
            If (Not (Me.EnergyProfileRowChangedEvent) Is Nothing) Then
                RaiseEvent EnergyProfileRowChanged(Me, New EnergyProfileRowChangeEvent(CType(e.Row,EnergyProfileRow), e.Action))
            End If
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Protected Overrides Sub OnRowChanging(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanging(e)
            If (Not (Me.EnergyProfileRowChangingEvent) Is Nothing) Then
                RaiseEvent EnergyProfileRowChanging(Me, New EnergyProfileRowChangeEvent(CType(e.Row,EnergyProfileRow), e.Action))
            End If
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Protected Overrides Sub OnRowDeleted(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleted(e)
            If (Not (Me.EnergyProfileRowDeletedEvent) Is Nothing) Then
                RaiseEvent EnergyProfileRowDeleted(Me, New EnergyProfileRowChangeEvent(CType(e.Row,EnergyProfileRow), e.Action))
            End If
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Protected Overrides Sub OnRowDeleting(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleting(e)
            If (Not (Me.EnergyProfileRowDeletingEvent) Is Nothing) Then
                RaiseEvent EnergyProfileRowDeleting(Me, New EnergyProfileRowChangeEvent(CType(e.Row,EnergyProfileRow), e.Action))
            End If
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Sub RemoveEnergyProfileRow(ByVal row As EnergyProfileRow)
            Me.Rows.Remove(row)
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Shared Function GetTypedTableSchema(ByVal xs As Global.System.Xml.Schema.XmlSchemaSet) As Global.System.Xml.Schema.XmlSchemaComplexType
            Dim type As Global.System.Xml.Schema.XmlSchemaComplexType = New Global.System.Xml.Schema.XmlSchemaComplexType()
            Dim sequence As Global.System.Xml.Schema.XmlSchemaSequence = New Global.System.Xml.Schema.XmlSchemaSequence()
            Dim ds As AgentPreferences = New AgentPreferences()
            Dim any1 As Global.System.Xml.Schema.XmlSchemaAny = New Global.System.Xml.Schema.XmlSchemaAny()
            any1.Namespace = "http://www.w3.org/2001/XMLSchema"
            any1.MinOccurs = New Decimal(0)
            any1.MaxOccurs = Decimal.MaxValue
            any1.ProcessContents = Global.System.Xml.Schema.XmlSchemaContentProcessing.Lax
            sequence.Items.Add(any1)
            Dim any2 As Global.System.Xml.Schema.XmlSchemaAny = New Global.System.Xml.Schema.XmlSchemaAny()
            any2.Namespace = "urn:schemas-microsoft-com:xml-diffgram-v1"
            any2.MinOccurs = New Decimal(1)
            any2.ProcessContents = Global.System.Xml.Schema.XmlSchemaContentProcessing.Lax
            sequence.Items.Add(any2)
            Dim attribute1 As Global.System.Xml.Schema.XmlSchemaAttribute = New Global.System.Xml.Schema.XmlSchemaAttribute()
            attribute1.Name = "namespace"
            attribute1.FixedValue = ds.Namespace
            type.Attributes.Add(attribute1)
            Dim attribute2 As Global.System.Xml.Schema.XmlSchemaAttribute = New Global.System.Xml.Schema.XmlSchemaAttribute()
            attribute2.Name = "tableTypeName"
            attribute2.FixedValue = "EnergyProfileDataTable"
            type.Attributes.Add(attribute2)
            type.Particle = sequence
            Dim dsSchema As Global.System.Xml.Schema.XmlSchema = ds.GetSchemaSerializable
            If xs.Contains(dsSchema.TargetNamespace) Then
                Dim s1 As Global.System.IO.MemoryStream = New Global.System.IO.MemoryStream()
                Dim s2 As Global.System.IO.MemoryStream = New Global.System.IO.MemoryStream()
                Try 
                    Dim schema As Global.System.Xml.Schema.XmlSchema = Nothing
                    dsSchema.Write(s1)
                    Dim schemas As Global.System.Collections.IEnumerator = xs.Schemas(dsSchema.TargetNamespace).GetEnumerator
                    Do While schemas.MoveNext
                        schema = CType(schemas.Current,Global.System.Xml.Schema.XmlSchema)
                        s2.SetLength(0)
                        schema.Write(s2)
                        If (s1.Length = s2.Length) Then
                            s1.Position = 0
                            s2.Position = 0
                            
                            Do While ((s1.Position <> s1.Length)  _
                                        AndAlso (s1.ReadByte = s2.ReadByte))
                                
                                
                            Loop
                            If (s1.Position = s1.Length) Then
                                Return type
                            End If
                        End If
                        
                    Loop
                Finally
                    If (Not (s1) Is Nothing) Then
                        s1.Close
                    End If
                    If (Not (s2) Is Nothing) Then
                        s2.Close
                    End If
                End Try
            End If
            xs.Add(dsSchema)
            Return type
        End Function
    End Class
    
    '''<summary>
    '''Represents the strongly named DataTable class.
    '''</summary>
    <Global.System.Serializable(),  _
     Global.System.Xml.Serialization.XmlSchemaProviderAttribute("GetTypedTableSchema")>  _
    Partial Public Class SystemDataTable
        Inherits Global.System.Data.TypedTableBase(Of SystemRow)
        
        Private columnisSystemTimeZone As Global.System.Data.DataColumn
        
        Private columnUserDefinedTimeZone As Global.System.Data.DataColumn
        
        Private columnisSystemDateTimeFormat As Global.System.Data.DataColumn
        
        Private columnUserDefinedDateFormat As Global.System.Data.DataColumn
        
        Private columnUserDefinedTimeFormat As Global.System.Data.DataColumn
        
        Private columnDefaultSaveLocation As Global.System.Data.DataColumn
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Sub New()
            MyBase.New
            Me.TableName = "System"
            Me.BeginInit
            Me.InitClass
            Me.EndInit
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New
            Me.TableName = table.TableName
            If (table.CaseSensitive <> table.DataSet.CaseSensitive) Then
                Me.CaseSensitive = table.CaseSensitive
            End If
            If (table.Locale.ToString <> table.DataSet.Locale.ToString) Then
                Me.Locale = table.Locale
            End If
            If (table.Namespace <> table.DataSet.Namespace) Then
                Me.Namespace = table.Namespace
            End If
            Me.Prefix = table.Prefix
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property isSystemTimeZoneColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnisSystemTimeZone
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property UserDefinedTimeZoneColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnUserDefinedTimeZone
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property isSystemDateTimeFormatColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnisSystemDateTimeFormat
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property UserDefinedDateFormatColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnUserDefinedDateFormat
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property UserDefinedTimeFormatColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnUserDefinedTimeFormat
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property DefaultSaveLocationColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnDefaultSaveLocation
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
         Global.System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Default Public ReadOnly Property Item(ByVal index As Integer) As SystemRow
            Get
                Return CType(Me.Rows(index),SystemRow)
            End Get
        End Property
        
        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Event SystemRowChanging As SystemRowChangeEventHandler
        
        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Event SystemRowChanged As SystemRowChangeEventHandler
        
        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Event SystemRowDeleting As SystemRowChangeEventHandler
        
        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Event SystemRowDeleted As SystemRowChangeEventHandler
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Overloads Sub AddSystemRow(ByVal row As SystemRow)
            Me.Rows.Add(row)
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Overloads Function AddSystemRow(ByVal isSystemTimeZone As Boolean, ByVal UserDefinedTimeZone As String, ByVal isSystemDateTimeFormat As Boolean, ByVal UserDefinedDateFormat As String, ByVal UserDefinedTimeFormat As String, ByVal DefaultSaveLocation As String) As SystemRow
            Dim rowSystemRow As SystemRow = CType(Me.NewRow,SystemRow)
            Dim columnValuesArray() As Object = New Object() {isSystemTimeZone, UserDefinedTimeZone, isSystemDateTimeFormat, UserDefinedDateFormat, UserDefinedTimeFormat, DefaultSaveLocation}
            rowSystemRow.ItemArray = columnValuesArray
            Me.Rows.Add(rowSystemRow)
            Return rowSystemRow
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As SystemDataTable = CType(MyBase.Clone,SystemDataTable)
            cln.InitVars
            Return cln
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New SystemDataTable()
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Friend Sub InitVars()
            Me.columnisSystemTimeZone = MyBase.Columns("isSystemTimeZone")
            Me.columnUserDefinedTimeZone = MyBase.Columns("UserDefinedTimeZone")
            Me.columnisSystemDateTimeFormat = MyBase.Columns("isSystemDateTimeFormat")
            Me.columnUserDefinedDateFormat = MyBase.Columns("UserDefinedDateFormat")
            Me.columnUserDefinedTimeFormat = MyBase.Columns("UserDefinedTimeFormat")
            Me.columnDefaultSaveLocation = MyBase.Columns("DefaultSaveLocation")
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Private Sub InitClass()
            Me.columnisSystemTimeZone = New Global.System.Data.DataColumn("isSystemTimeZone", GetType(Boolean), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnisSystemTimeZone)
            Me.columnUserDefinedTimeZone = New Global.System.Data.DataColumn("UserDefinedTimeZone", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnUserDefinedTimeZone)
            Me.columnisSystemDateTimeFormat = New Global.System.Data.DataColumn("isSystemDateTimeFormat", GetType(Boolean), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnisSystemDateTimeFormat)
            Me.columnUserDefinedDateFormat = New Global.System.Data.DataColumn("UserDefinedDateFormat", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnUserDefinedDateFormat)
            Me.columnUserDefinedTimeFormat = New Global.System.Data.DataColumn("UserDefinedTimeFormat", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnUserDefinedTimeFormat)
            Me.columnDefaultSaveLocation = New Global.System.Data.DataColumn("DefaultSaveLocation", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnDefaultSaveLocation)
            Me.columnisSystemTimeZone.AllowDBNull = false
            Me.columnisSystemTimeZone.DefaultValue = CType(false,Boolean)
            Me.columnUserDefinedTimeZone.AllowDBNull = false
            Me.columnUserDefinedTimeZone.DefaultValue = CType("GTB Standard Time",String)
            Me.columnisSystemDateTimeFormat.AllowDBNull = false
            Me.columnisSystemDateTimeFormat.DefaultValue = CType(false,Boolean)
            Me.columnUserDefinedDateFormat.AllowDBNull = false
            Me.columnUserDefinedDateFormat.DefaultValue = CType("MM/dd/yy|MM/dd/yyyy",String)
            Me.columnUserDefinedTimeFormat.AllowDBNull = false
            Me.columnUserDefinedTimeFormat.DefaultValue = CType("h:mm tt|h:mm:ss tt|hh:mm:ss tt|h:mm:ss |h:mm:ss tt|hh:mm:ss tt|H:mm:ss|h:mm:ss |h:mm:ss tt" &
                    "|h:mm:ss ",String)
            Me.columnDefaultSaveLocation.AllowDBNull = false
            Me.columnDefaultSaveLocation.DefaultValue = CType("",String)
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Function NewSystemRow() As SystemRow
            Return CType(Me.NewRow,SystemRow)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New SystemRow(builder)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(SystemRow)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Protected Overrides Sub OnRowChanged(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanged(e)
            If (Not (Me.SystemRowChangedEvent) Is Nothing) Then
                RaiseEvent SystemRowChanged(Me, New SystemRowChangeEvent(CType(e.Row,SystemRow), e.Action))
            End If
        End Sub
    End Class
    
End Class
