''' <summary>
''' Declares entry points in the native library sx32w.dll for managed callers. All of them except
''' RNBOsproEnumServer and RNBOsproCleanup take a caller-allocated packet byte array as their first
''' argument, and that array is the state carried from one call to the next. Results come back
''' through ByRef parameters or through caller-supplied byte buffers, while the Short return value
''' carries the call's status. Because these are VB Declare statements without an Ansi or Unicode
''' modifier, the String argument of RNBOsproSetContactServer is marshaled as ANSI.
''' </summary>
Public Class SuperProNativeApi


	Declare Function RNBOsproFormatPacket Lib "sx32w.dll" (ByVal packet() As Byte, ByRef apiPacketSize As Integer) As Short
	Declare Function RNBOsproInitialize Lib "sx32w.dll" (ByVal packet() As Byte) As Short
	Declare Function RNBOsproGetFullStatus Lib "sx32w.dll" (ByVal packet() As Byte) As Short
	Declare Function RNBOsproGetVersion Lib "sx32w.dll" (ByVal packet() As Byte, ByRef majVersion As Byte, ByRef minVersion As Byte, ByRef revision As Byte, ByRef osDrvrType As Byte) As Short
	Declare Function RNBOsproGetKeyType Lib "sx32w.dll" (ByVal packet() As Byte, ByRef keyFamily As Integer, ByRef keyFormFactor As Integer, ByRef memorySize As Integer) As Short
	Declare Function RNBOsproFindFirstUnit Lib "sx32w.dll" (ByVal packet() As Byte, ByVal developerID As Integer) As Short
	Declare Function RNBOsproFindNextUnit Lib "sx32w.dll" (ByVal packet() As Byte) As Short
	Declare Function RNBOsproRead Lib "sx32w.dll" (ByVal packet() As Byte, ByVal address As Integer, ByRef data As Integer) As Short
	Declare Function RNBOsproExtendedRead Lib "sx32w.dll" (ByVal packet() As Byte, ByVal address As Integer, ByRef data As Integer, ByRef accessCode As Byte) As Short
	Declare Function RNBOsproWrite Lib "sx32w.dll" (ByVal packet() As Byte, ByVal writePassword As Integer, ByVal address As Short, ByVal data As Integer, ByVal accessCode As Byte) As Short
	Declare Function RNBOsproOverwrite Lib "sx32w.dll" (ByVal packet() As Byte, ByVal writePassword As Integer, ByVal OverwritePassword1 As Integer, ByVal OverwritePassword2 As Integer, ByVal address As Short, ByVal datum As Integer, ByVal accessCode As Byte) As Short
	Declare Function RNBOsproDecrement Lib "sx32w.dll" (ByVal packet() As Byte, ByVal writePassword As Integer, ByVal address As Integer) As Short
	Declare Function RNBOsproActivate Lib "sx32w.dll" (ByVal packet() As Byte, ByVal writePassword As Integer, ByVal applicationPassword1 As Integer, ByVal applicationPassword2 As Integer, ByVal address As Short) As Short
	Declare Function RNBOsproQuery Lib "sx32w.dll" (ByVal packet() As Byte, ByVal address As Short, ByVal queryString() As Byte, ByVal response() As Byte, ByRef response32 As Long, ByVal length As Short) As Short
	Declare Function RNBOsproGetHardLimit Lib "sx32w.dll" (ByVal packet() As Byte, ByRef hardlimit As Integer) As Short
	Declare Function RNBOsproGetContactServer Lib "sx32w.dll" (ByVal packet() As Byte, ByVal serverName() As Byte, ByVal bufferSize As Integer) As Short
	Declare Function RNBOsproSetContactServer Lib "sx32w.dll" (ByVal packet() As Byte, ByVal serverName As String) As Short
	Declare Function RNBOsproGetSubLicense Lib "sx32w.dll" (ByVal packet() As Byte, ByVal cellAddress As Short) As Short
	Declare Function RNBOsproSetProtocol Lib "sx32w.dll" (ByVal packet() As Byte, ByVal protocolFlag As Short) As Short
	Declare Function RNBOsproSetHeartBeat Lib "sx32w.dll" (ByVal packet() As Byte, ByVal heartbeat As Integer) As Short
	Declare Function RNBOsproReleaseLicense Lib "sx32w.dll" (ByVal packet() As Byte, ByVal cellAddress As Short, ByRef numOfLic As Integer) As Short
	Declare Function RNBOsproEnumServer Lib "sx32w.dll" (ByVal enumflag As Integer, ByVal developerID As Integer, ByVal serverBuffer() As Byte, ByRef numOfServers As Short) As Short
	Declare Function RNBOsproSetSharedLicense Lib "sx32w.dll" (ByVal packet() As Byte, ByVal shareMainLic As Short, ByVal shareSubLic As Short) As Short
	Declare Function RNBOsproGetKeyInfo Lib "sx32w.dll" (ByVal packet() As Byte, ByVal developerID As Integer, ByVal keyIndex As Short, ByVal keyBuffer() As Byte) As Short
	Declare Function RNBOsproCleanup Lib "sx32w.dll" () As VariantType




End Class
