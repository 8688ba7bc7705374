/// <summary>
/// Constants recording the Fody and Costura weaver versions applied here.
/// </summary>
internal class CynoDorShared_ProcessedByFody
{
	internal const string FodyVersion = "6.6.0.0";
	internal const string Costura = "4.1.0.0";
}
