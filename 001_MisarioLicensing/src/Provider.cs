namespace Misario.Licensing
{
	/// <summary>
	/// The licensing provider of this program: Version names the licence format this library
	/// reads, and is sent with the licence request (the service's GetLicense2 takes it as a string).
	/// </summary>
	public static class Provider
	{
		public const string Version = "1.0";
	}
}
