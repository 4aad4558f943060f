using Tamir.SharpSsh.jsch;

namespace ECRFTPNET
{
	/// <summary>Hands the password it is given to the SSH session and accepts the server's host key.</summary>
	public class MyUserInfo : UserInfo
	{
		public string setPassword { get; set; }

		public string getPassword() { return setPassword; }

		public bool promptPassword(string message) { return true; }

		public bool promptYesNo(string message) { return true; }
	}
}
