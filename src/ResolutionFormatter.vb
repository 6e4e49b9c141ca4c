''' <summary>
''' Formats readings to the resolution set for each measurement type and value range in
''' q_belmemex_mloc_resolution. Initialize must run first; until then every lookup throws, and the
''' catch blocks fall back.
''' </summary>
Public Class ResolutionFormatter

    Private Shared _rangeDS As DataSet

    Public Shared Sub Initialize(ByRef refs As ReferenceObjects)
        ' The table is shared by all callers, and calling Initialize again replaces it for all of
        ' them.
        _rangeDS = refs.Pdo.getMeasLocResolutionList()
    End Sub

    Public Shared Function FormatValueForResolutionWithRefLookup(ByVal dataValue As Single, ByVal belmemex_mloc_type_id As Integer, ByVal defaultResolution As Integer, ByVal testEventNumDataDT As DataTable, Optional ByRef numberOfDecimalsPlacesUsed As Integer = 3) As String
        Try
            ' -1 means no reference value, and FormatValueForResolution then skips the ref_value
            ' filter.
            Dim ref_value As Integer = -1

            'The following logic has been optimized as 'not editable' exceptions will not apply to report display yet a user could specify a different EU type to 
            'use than the one enforced by the system.  In this case, we will default to ref_value = -1.

            'Lookup q_belmemex_mloc_resolution for any rows with the associated belmemex_mloc_type_id ('zprt10' test_type)

            Dim selectFilterBuilder As String = String.Format("belmemex_mloc_type_id='{0}'", belmemex_mloc_type_id)

            Dim rangeRows() As DataRow = _rangeDS.Tables("q_belmemex_mloc_resolution").Select(selectFilterBuilder)

            Dim rangeRow As DataRow = Nothing

            If rangeRows.Length > 0 Then
                ' Only the first row for the type is checked for an EU type override.
                rangeRow = rangeRows(0)
                Dim enforcedRefEuTypeCode As Integer
                'check if there is a eu_type override
                If rangeRow.Item("ref_eu_type_code") IsNot DBNull.Value Then
                    enforcedRefEuTypeCode = rangeRow.Item("ref_eu_type_code")
                    'get the value from the testEventNumDataDT from the eu_type_code of the ref_eu_type_code
                    Dim rowsSearch() As DataRow = testEventNumDataDT.Select(String.Format("eu_type_code='{0}'", enforcedRefEuTypeCode))

                    'EUType override causes adjustments
                    If rowsSearch.Length > 0 Then
                        ' data_value is stored in an Integer, so a fractional reading is rounded
                        ' before it is compared with ref_value.
                        ref_value = rowsSearch(0).Item("data_value")
                    End If
                End If

            End If

            'Finally call into the FormatValueForResolution function.
            Return FormatValueForResolution(dataValue, belmemex_mloc_type_id, defaultResolution, ref_value, numberOfDecimalsPlacesUsed)

        Catch ex As Exception
            Debug.DisplayError(ex)
            ' Falls back to the default resolution, as FormatValueForResolution does.
            numberOfDecimalsPlacesUsed = defaultResolution
            Return DecimalFormat(dataValue, defaultResolution)
        End Try
    End Function

    Public Shared Function FormatValueForResolution(ByVal dataValue As Single, ByVal belmemex_mloc_type_id As Integer, ByVal defaultResolution As Integer, Optional ByVal ref_value As Integer = -1, Optional ByRef numberOfDecimalsPlacesUsed As Integer = 3) As String
        Try
            Dim selectFilterBuilder As String = String.Format("belmemex_mloc_type_id='{0}'", belmemex_mloc_type_id)
            'Add in the ref_value to the select statment if it was provided. 
            'If the ref_value is null on a row still grab it or if the row ref_value matches the one provided grab those.  Later preference will be given to the specific rows. 
            'This way we can honor EU override logic at the report formatting level.
            If ref_value <> -1 Then
                ' Rows with a NULL ref_value pass this filter too. The loop below prefers a row
                ' with that ref_value over a NULL one when both ranges contain the value.
                selectFilterBuilder = String.Format("belmemex_mloc_type_id='{0}' AND (ref_value='{1}' OR ref_value is NULL)", belmemex_mloc_type_id, ref_value)
            End If

            'Lookup q_belmemex_mloc_resolution for any rows with the associated belmemex_mloc_type_id
            Dim rangeRows() As DataRow = _rangeDS.Tables("q_belmemex_mloc_resolution").Select(selectFilterBuilder)

            If rangeRows.Length > 0 Then

                'If detected then the resolution value to round to and use decimal formatting.

                Dim minRange As Single
                Dim maxRange As Single

                'Iterator over each row.
                Dim rangeRow As DataRow = Nothing
                For Each row As DataRow In rangeRows
                    If row.Item("lower_range_value") IsNot DBNull.Value Then
                        minRange = row.Item("lower_range_value")
                    Else
                        minRange = Single.MinValue
                    End If
                    If row.Item("upper_range_value") IsNot DBNull.Value Then
                        maxRange = row.Item("upper_range_value")
                    Else
                        maxRange = Single.MaxValue
                    End If
                    ' Both bounds are inclusive, and a NULL bound leaves that side open.
                    If dataValue >= minRange And dataValue <= maxRange Then
                        If rangeRow Is Nothing Then rangeRow = row
                        If ref_value = -1 OrElse row.Item("ref_value") IsNot DBNull.Value Then
                            rangeRow = row
                            Exit For
                        End If
                    End If
                Next

                ' Used only when rows exist but no range matches. numberOfDecimalsPlacesUsed then
                ' is set to defaultResolution.
                Dim formatter As String = String.Format("F{0}", defaultResolution)
                numberOfDecimalsPlacesUsed = defaultResolution

                '(Resolution should always be a power of 10, 
                'lower bounds minValue aren't 0 but instead X  
                'requiring moving the number being tested to a new 0 and then adding X back.)

                Dim resolution As Single = 1
                Dim roundedDataValue As Single = dataValue

                If Not rangeRow Is Nothing Then
                    resolution = rangeRow.Item("resolution")

                    '0.5 mean to the 10th
                    Select Case resolution
                        ' The cases are tested from the largest threshold down, so the first one
                        ' met wins. 0.5 gives F1, 0.05 gives F2, and any resolution of 5 or more
                        ' also gives F1. Anything below 0.0000001 gives F3.
                        Case Is >= 0.1F
                            formatter = "F1"
                            numberOfDecimalsPlacesUsed = 1
                        Case Is >= 0.01F
                            formatter = "F2"
                            numberOfDecimalsPlacesUsed = 2
                        Case Is >= 0.001F
                            formatter = "F3"
                            numberOfDecimalsPlacesUsed = 3
                        Case Is >= 0.0001F
                            formatter = "F4"
                            numberOfDecimalsPlacesUsed = 4
                        Case Is >= 0.00001F
                            formatter = "F5"
                            numberOfDecimalsPlacesUsed = 5
                        Case Is >= 0.000001F
                            formatter = "F6"
                            numberOfDecimalsPlacesUsed = 6
                        Case Is >= 0.0000001F
                            formatter = "F7"
                            numberOfDecimalsPlacesUsed = 7
                        Case Else
                            formatter = "F3"
                            numberOfDecimalsPlacesUsed = 3
                    End Select

                    ' Snaps the value to a multiple of the resolution. With 12.34 and 0.5:
                    ' 12.34/0.5 = 24.68, which rounds to 25, giving 12.5. Math.Round rounds halves
                    ' to even, so 12.25 gives 24.5, which rounds to 24, giving 12.0.
                    roundedDataValue = CSng(Math.Round(dataValue / resolution) * resolution)
                End If

                Dim overrideValue As String = roundedDataValue.ToString(formatter)

                Return overrideValue

            End If

        Catch ex As Exception
            Debug.DisplayError(ex)
        End Try

        'Existing logic state is to fallback to what the test report triplet
        Dim backupNoResolution As String = DecimalFormat(dataValue, defaultResolution)
        numberOfDecimalsPlacesUsed = defaultResolution
        Return backupNoResolution
    End Function

    Public Shared Function DecimalFormat(ByVal OriginalNum As Single, ByVal DecimalPoint As Integer) As String
        Try
            ' Unlike the F formats above, FormatNumber applies digit grouping from the regional
            ' settings.
            Return FormatNumber(OriginalNum, DecimalPoint)
        Catch ex As Exception
            Return OriginalNum
        End Try
    End Function

End Class
