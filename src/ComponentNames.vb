' Holds the fixed string names by which application components are identified, kept as
' compile-time constants in one module so every caller uses the same spelling.
Option Strict On

Public Module ComponentNames
    ' Please note that you are not allowed to use the name of a process layer in cases other than
    ' initializing the ProcessLayerConnection.
    Public Const AlertAlarm As String = "Alert Alarm"
    Public Const AssetManager As String = "AssetManager"
    Public Const AccountManager As String = "AccountManager"
    Public Const Charting As String = "Charting"
    ''' <summary>
    ''' The values do not share one casing style: "costanalysis", "pdo" and "scheduler" are lower
    ''' case while "AssetManager" is Pascal case, so copy a value exactly rather than deriving it
    ''' from the constant's name.
    ''' </summary>
    Public Const CostAnalysis As String = "costanalysis"
    Public Const DataSync As String = "DataSync"
    Public Const Diagnostic As String = "Diagnostic"

    ''' <summary>
    ''' Emax and Mce hold the digit strings "2" and "1", not words, unlike the EmaxRun and MceRunNet
    ''' names beside them.
    ''' </summary>
    Public Const Emax As String = "2"
    Public Const EmaxRun As String = "EmaxRun"
    Public Const Mce As String = "1"
    Public Const MceRunNet As String = "MCERunNet"
    Public Const MciRunM As String = "MCIRunM"

    Public Const Messaging As String = "Messaging"

    Public Const PDO As String = "pdo"
    Public Const PDS As String = "pds"
    Public Const PDLComp As String = "pdl"
    Public Const Report As String = "Report"
    Public Const Scheduler As String = "scheduler"
    Public Const UI As String = "UI"
    Public Const ProcessLayer As String = "ProcessLayer"
    Public Const CalcFaultZone As String = "CalcFaultZone"
    Public Const AzureBus As String = "AzureBus"

End Module
