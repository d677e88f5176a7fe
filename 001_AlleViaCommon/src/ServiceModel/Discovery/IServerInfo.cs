namespace AlleVia.Common.ServiceModel.Discovery
{

	/// <summary>
	/// Represents a service host information.
	/// </summary>
	public interface IServerInfo
	{

		/// <summary>
		/// Gets the <b>service host</b> name.
		/// </summary>
		/// <value>The <b>service host</b> name.</value>
		string Name { get; }


		/// <summary>
		///  Gets the <b>service host</b>  physical address.
		/// </summary>
		/// <value>The <b>service host</b> physical address.</value>
		string Address { get; }
	}
}
