namespace Communication.Enums
{
	/// <summary>
	/// Kind of link a TransmissionParams describes; Device.InitializeTransmission picks the
	/// transmission class from it.
	/// </summary>
	public enum eTransmissionType
	{
		Unknown,
		Serial_COM,
		TCP_IP,
		UDP,
		PIPE
	}
}
