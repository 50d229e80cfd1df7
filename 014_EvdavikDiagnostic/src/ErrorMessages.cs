/*
 * Models an error report as serializable objects. ErrorMessage holds the user, the time and an
 * attachment, plus an exception chain, the application environment and a full system snapshot.
 * AppEnvironment records product, executable and assembly details, with a fallback for when
 * WinForms application data is unavailable. ExceptionMessage mirrors an exception and its inner
 * exceptions as a linked chain. Each class has public fields and a parameterless constructor so
 * XmlSerializer can write and read it.
 */
namespace Evdavik.Diagnostic
{
	using System;
	using System.Diagnostics;
	using System.Collections.Generic;
	using System.Text;
	using System.Windows.Forms;
	using System.Reflection;
	using System.Xml.Serialization;
	using System.Xml.Schema;
	using System.IO;
	
	/// <summary>
	/// Serialized elements are placed in this XML namespace, so a reader must use the same
	/// namespace to deserialize.
	/// </summary>
	[XmlType(Namespace="http://www.vendor.example/diagnostics")]
	public class ErrorMessage
	{
		public string message;
		public string UserName;
		public string UserLicense;
		public DateTime OccuredAt;
		public ExceptionMessage exception;
		public AppEnvironment app;
		public CurrentSystem system;
		public byte[] Attachment;
		public string AttachmentFilename;

		public ErrorMessage()
		{
			// Stamped with local time at construction, not when the report is sent or serialized.
			OccuredAt = DateTime.Now;
		}
		
		/// <summary>
		/// Null parts print as empty text after their label. Nested parts use their own multi-line
		/// ToString.
		/// </summary>
		public override string ToString()
		{	
			StringBuilder sb = new StringBuilder();
			sb.AppendFormat("Message={0}\r\n",message);
			sb.AppendFormat("UserName={0}\r\n",UserName);
			sb.AppendFormat("UserLicense={0}\r\n",UserLicense);
			sb.AppendFormat("OccuredAt={0}\r\n",OccuredAt);
			sb.AppendFormat("Exception={0}\r\n",exception);
			sb.AppendFormat("Application={0}\r\n",app);
			sb.AppendFormat("System={0}\r\n",system);
			return sb.ToString();
		}
	}

	public class AppEnvironment 
	{
		public string productid;
		public string application;
		public string version;
		public string executablepath;
		public DateTime executablecreated;
		public DateTime executablechanged;
		public string executingassembly;
		public string entryassembly;
		public string[] referencedassemblies;
		public string[] loadedassemblies;
	
		public AppEnvironment(){}
		
		/// <summary>
		/// GetEntryAssembly can return null, for example under an unmanaged host, so the given
		/// assembly stands in as the entry assembly.
		/// </summary>
		public AppEnvironment(Assembly executingassembly)
		{
			Assembly entryassembly = Assembly.GetEntryAssembly();
			if (entryassembly==null)
				entryassembly=executingassembly;
			// Product data comes from the WinForms Application class. On any exception the entry
			// assembly's full name and version are used instead, and executablepath and the two
			// dates keep their defaults.
			try
			{
				FileInfo fi = new FileInfo(System.Windows.Forms.Application.ExecutablePath);
				application=System.Windows.Forms.Application.ProductName;
				version=System.Windows.Forms.Application.ProductVersion;
				executablecreated=fi.CreationTime;
				executablechanged=fi.LastWriteTime;
				// Only the file name is stored, not the directory.
				executablepath=fi.Name;
			}
			catch(Exception)
			{
				application = entryassembly.FullName.ToString();
				version = entryassembly.GetName().Version.ToString();
			}
			this.executingassembly = executingassembly.FullName;
			this.entryassembly = entryassembly.FullName.ToString();
			this.referencedassemblies = ReferencedAssemblyList(entryassembly);
			this.loadedassemblies = LoadedAssemblyList();
		}
		
		public static string[] ReferencedAssemblyList(Assembly ass)
		{
			List<String> res=new List<string>();
			foreach (var a in ass.GetReferencedAssemblies())
			{
				res.Add(a.FullName);
			}
			return res.ToArray();
		}
		
		public static string[] LoadedAssemblyList()
		{
			List<String> res=new List<string>();
			foreach (var a in AppDomain.CurrentDomain.GetAssemblies())
			{
				res.Add(a.FullName);
			}
			return res.ToArray();
		}

		/// <summary>
		/// Lists only scalar facts; the referenced and loaded assembly arrays are not printed.
		/// executingassembly and entryassembly are dereferenced, so this expects an object built by
		/// the assembly constructor.
		/// </summary>
		public override string ToString()
		{
			StringBuilder sb = new StringBuilder();
			sb.AppendFormat("Environment\r\n");
			sb.AppendFormat("  ProductId: {0}\r\n",productid);
			sb.AppendFormat("  Application: {0}\r\n",application);
			sb.AppendFormat("  version: {0}\r\n",version);
			sb.AppendFormat("  executablepath: {0}\r\n",executablepath);
			sb.AppendFormat("  executablecreated: {0}\r\n", executablecreated.ToString());
			sb.AppendFormat("  executablechanged: {0}\r\n",executablechanged.ToString());
			sb.AppendFormat("  executingassembly: {0}\r\n",executingassembly.ToString());
			sb.AppendFormat("  entryassembly: {0}\r\n",entryassembly.ToString());
			return sb.ToString();
		}
	}

	public class ExceptionMessage
	{
		public string message;
		public string stacktrace;
		public string exceptiontype;
		public string source;
		public string target;
		public ExceptionMessage inherited;
	
		public ExceptionMessage() {}
		
		/// <summary>
		/// Recurses over InnerException, so a chain of three exceptions gives three linked
		/// ExceptionMessage objects, outermost first.
		/// </summary>
		public ExceptionMessage(Exception ex)
		{
			this.message = ex.Message;
			this.stacktrace = ex.StackTrace;
			if (ex.InnerException!=null)
				inherited = new ExceptionMessage(ex.InnerException);
			this.source = ex.Source;
			if (ex.TargetSite!=null)
				this.target = ex.TargetSite.ToString();
			this.exceptiontype = ex.GetType().Name;
		}

		public override string ToString()
		{
			StringBuilder sb = new StringBuilder();
			sb.AppendFormat("Fehler\r\n");
			sb.AppendFormat("  Message: {0}\r\n",message);
			sb.AppendFormat("  Stacktrace: {0}\r\n",stacktrace);
			sb.AppendFormat("  ExceptionType: {0}\r\n",exceptiontype);
			sb.AppendFormat("  Source: {0}\r\n",source);
			sb.AppendFormat("  Target: {0}\r\n",target);
			sb.AppendFormat("  Inner: {0}\r\n",inherited);
			return sb.ToString();
		}
		
		/// <summary>
		/// Joins messages from outermost to innermost with CRLF; "A" wrapping "B" gives "A\r\nB".
		/// </summary>
		public string FullMessage()
		{
			if (inherited!=null)
				return string.Format("{0}\r\n{1}",message,inherited.FullMessage());
			return message;
		}
	}
}
