using Tamir.SharpSsh.jsch;

namespace ECRFTPNET
{
	/// <summary>Progress monitor of the SFTP downloads: it does nothing.</summary>
	public class MyProgressMonitor : SftpProgressMonitor
	{
		public override void init(int op, string src, string dest, long max) { }

		public override bool count(long count) { return true; }

		public override void end() { }
	}
}
