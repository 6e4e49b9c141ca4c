''' <summary>
''' Instance wrapper over the Declare functions of SuperProNativeApi. It owns the packet that
''' RNBOsproFormatPacket sizes and passes it as the first argument of each native call.
''' </summary>
Public Class Superpro

	Private _packet() As Byte = New Byte() {}

	Public Function RNBOsproFormatPacket(ByVal packetSize As Integer) As Short
		_packet = New Byte(packetSize - 1) {}
		Return SuperProNativeApi.RNBOsproFormatPacket(_packet, packetSize)
	End Function

	Public Function RNBOsproInitialize() As Short
		Return SuperProNativeApi.RNBOsproInitialize(_packet)
	End Function

	Public Function RNBOsproFindFirstUnit(ByVal developerID As Integer) As Short
		Return SuperProNativeApi.RNBOsproFindFirstUnit(_packet, developerID)
	End Function

	Public Function RNBOsproFindNextUnit() As Short
		Return SuperProNativeApi.RNBOsproFindNextUnit(_packet)
	End Function

	Public Function RNBOsproRead(ByVal address As Integer, ByRef data As Integer) As Short
		Return SuperProNativeApi.RNBOsproRead(_packet, address, data)
	End Function

End Class
