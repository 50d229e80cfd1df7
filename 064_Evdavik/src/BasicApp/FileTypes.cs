/*
 * Describes file formats by display name and extension and builds the stream chain used to load
 * and save a document in each format. CreateStream in PlainFileType opens a NetworkFile on disk,
 * and the subclass overrides call base and wrap the result in EncryptedNetworkFile and then
 * CompressedNetworkFile. Written data is therefore gzipped, then encrypted, then stored. Both
 * wrappers forward FileName, CanSave, CanWrite, ClearFileName and CutLength to the stream beneath
 * them, and add their own layer only in Open and Close. Each Close finishes its own layer before
 * passing the close down, so a write is complete only after Close.
 */
using System;
using System.IO;
using Evdavik;
using Evdavik.Documents;
using Evdavik.AppComposition;
using System.Security.Cryptography;
using ICSharpCode.SharpZipLib.GZip;
using ICSharpCode.SharpZipLib.Zip;

namespace Evdavik.BasicApp
{
	/// <summary>
	/// Base of the file-type hierarchy; subclasses differ only in how CreateStream layers streams
	/// over one another.
	/// </summary>
	public abstract class FileType : IFileType
	{
		protected string m_Extension;
		protected string m_TypeName;
		protected bool m_bReadonly;

		#region IFileType Members

		public abstract IBaseStream CreateStream(string filename, bool OpenReadOnly, FileMode mode);

		public string Extension
		{
			get
			{
				return m_Extension;
			}
		}

		public string FilterString
		{
			get
			{
				// Example: type "Text" with extension ".txt" gives "Text (*.txt)|*.txt", the
				// description and pattern pair used by file dialog filters.
				return string.Format("{0} (*{1})|*{1}", m_TypeName, m_Extension);
			}
		}

		public bool IsReadOnly
		{
			get
			{
				return m_bReadonly;
			}
		}

		public string TypeName
		{
			get
			{
				return m_TypeName;
			}
		}

		#endregion

		public FileType(string typename, string extension, bool bReadonly)
		{
			// Prefixes a dot only when the extension does not already start with one: "txt"
			// becomes ".txt", ".txt" stays, "a.b" becomes ".a.b", and null stays null.
			if (extension != null && extension.IndexOf('.') != 0)
				extension = '.' + extension;
			m_TypeName = typename;
			m_Extension = extension;
			m_bReadonly = bReadonly;
		}
	}

	public class EncryptedFileType : PlainFileType
	{
		public EncryptedFileType(string typename, string extension, bool bReadonly)
			: base(typename, extension, bReadonly)
		{
		}


		public override IBaseStream CreateStream(string filename, bool OpenReadOnly, FileMode mode)
		{
			// The plain file is opened first; encryption is applied later, in Open, on top of its
			// stream.
			return new EncryptedNetworkFile(base.CreateStream(filename, OpenReadOnly, mode));
		}

	}

	public class CompressedEncryptedFileType : EncryptedFileType
	{
		public CompressedEncryptedFileType(string typename, string extension, bool bReadonly)
			: base(typename, extension, bReadonly)
		{

		}

		public override IBaseStream CreateStream(string filename, bool OpenReadOnly, FileMode mode)
		{
			// Here base is EncryptedFileType, so the chain is compression over encryption over the
			// plain file.
			return new CompressedNetworkFile(base.CreateStream(filename, OpenReadOnly, mode));
		}
	}

	public class CompressedFileType : PlainFileType
	{
		public CompressedFileType(string typename, string extension, bool bReadonly)
			: base(typename, extension, bReadonly)
		{

		}

		public override IBaseStream CreateStream(string filename, bool OpenReadOnly, FileMode mode)
		{
			return new CompressedNetworkFile(base.CreateStream(filename, OpenReadOnly, mode));
		}
	}

	public class MemoryFileType : PlainFileType
	{
		/// <summary>
		/// The display name comes from the translator entry "AllFiles"; ".*" already starts with a
		/// dot and is kept as is.
		/// </summary>
		public MemoryFileType() : base(Central.Instance.Get<ILocalizeString>(Sole.Translator)["AllFiles"], ".*", false) { }

		public override IBaseStream CreateStream(string filename, bool OpenReadOnly, FileMode mode)
		{
			// This type can describe a format for filters but cannot open a file itself.
			throw new NotSupportedException();
		}
	}

	public class PlainFileType : FileType
	{
		public PlainFileType(string typename, string extension, bool bReadonly)
			: base(typename, extension, bReadonly)
		{
		}


		public override IBaseStream CreateStream(string filename, bool OpenReadOnly, FileMode mode)
		{
			return new NetworkFile(filename, OpenReadOnly, mode);
		}

	}

	/// <summary>
	/// Keeps one FileStream open for its whole life and remembers the file's last write time, so
	/// CanSave can detect changes made elsewhere.
	/// </summary>
	public class NetworkFile : IBaseStream
	{

		private bool m_OpenedReadonly;
		private bool m_lockfile;
		private FileStream m_currentfile;
		private DateTime m_TimeOnOpen;
		bool m_ReadOnlyRequested;
		string m_filename;
		FileMode m_mode;

		public string FileName
		{
			get { return m_filename; }
		}

		public bool CanWrite()
		{
			if (m_currentfile != null)
				return !m_OpenedReadonly;
			return false;
		}

		public void ClearFileName()
		{
			m_filename = null;
		}

		public void Close(bool bPhysical)
		{
			if (m_currentfile != null)
				if (bPhysical == false)
				{
					// A logical close only flushes and keeps the handle open; re-reading the write
					// time stops this process's own save from later looking like a foreign change
					// in CanSave.
					m_currentfile.Flush();
					// After ClearFileName there is no path to check, so the timestamp update is
					// skipped.
					if (m_filename == null)
						return;
					m_TimeOnOpen = new System.IO.FileInfo(m_filename).LastWriteTime;
				}
				else
				{
					// Only a physical close releases the handle.
					m_currentfile.Close();
				}
		}

		public void CutLength()
		{
			// Truncates at the current position so a shorter save leaves no stale tail: writing
			// 600 bytes over a 1000-byte file sets its length to 600.
			if (m_currentfile != null && m_currentfile.CanWrite && m_currentfile.CanSeek && m_currentfile.Position < m_currentfile.Length)
				m_currentfile.SetLength(m_currentfile.Position);
		}

		protected FileStream OpenFileStream()
		{
			FileStream ret;
			try
			{
				if (m_ReadOnlyRequested == false)
				{
					// FileShare.Read lets others read the file but not write it while this handle
					// is held.
					ret = new FileStream(m_filename, m_mode, FileAccess.ReadWrite, FileShare.Read);
					m_OpenedReadonly = m_ReadOnlyRequested;
				}
				else
				{
					ret = new FileStream(m_filename, m_mode, FileAccess.Read, FileShare.Read);
					m_OpenedReadonly = true;
				}
			}
			catch (Exception)
			{
				// After any exception, falls back to opening the existing file for reading only,
				// ignoring the requested mode. The instance is marked read-only so CanSave
				// refuses.
				ret = new FileStream(m_filename, FileMode.Open, FileAccess.Read);
				m_OpenedReadonly = true;
			}
			// Baseline for the change check in CanSave.
			m_TimeOnOpen = new System.IO.FileInfo(m_filename).LastWriteTime;
			return ret;
		}

		public NetworkFile(string filename, bool OpenReadOnly, FileMode mode)
		{
			m_ReadOnlyRequested = OpenReadOnly;
			m_filename = filename;
			m_mode = mode;
			m_currentfile = OpenFileStream();
		}

		public bool CanSave()
		{
			if (m_OpenedReadonly)
			{
				Central.Instance.Get<IConsole>(Sole.LocaleConsole).Prompt("FileReadonlySave", ConsoleCategory.Failed);
				return false;
			}
			// A write time newer than the baseline means the file changed since it was opened or
			// last flushed. The user is asked, with Yes as the default, and only the answer No
			// stops the save.
			if (new FileInfo(m_currentfile.Name).LastWriteTime > m_TimeOnOpen &&
				Central.Instance.Get<IConsole>(Sole.LocaleConsole).Question("FileOpenByOtherUser", ConsoleResult.Yes, ConsoleCategory.Warning) == ConsoleResult.No)
				return false;
			return true;
		}

		public Stream Open(bool ForWriting)
		{
			if (!m_currentfile.CanWrite && ForWriting)
				throw new InvalidOperationException(Central.Instance.Get<ILocalizeString>(Sole.Translator)["FileSaveFailed"]);
			// Each Open rewinds and returns the same FileStream rather than a new one, so
			// successive opens share one handle and one position.
			m_currentfile?.Seek(0, SeekOrigin.Begin);
			return m_currentfile;
		}
	}

	/// <summary>
	/// Adapts an existing Stream to IBaseStream with no file on disk, so CanSave never refuses and
	/// FileName is a fixed label.
	/// </summary>
	public class MemoryFile : IBaseStream
	{
		Stream m_currentfile;

		public string FileName
		{
			get
			{
				return "in memory";
			}
		}

		public bool CanSave()
		{
			return true;
		}

		public bool CanWrite()
		{
			return m_currentfile != null;
		}

		public void ClearFileName()
		{
		}

		/// <summary>
		/// bPhysical is ignored: every close flushes and closes the wrapped stream.
		/// </summary>
		public void Close(bool bPhysical)
		{
			if (m_currentfile != null)
			{
				m_currentfile.Flush();
				m_currentfile.Close();
			}
		}

		public void CutLength()
		{
			if (m_currentfile != null && m_currentfile.CanWrite && m_currentfile.CanSeek && m_currentfile.Position < m_currentfile.Length)
				m_currentfile.SetLength(m_currentfile.Position);
		}

		public MemoryFile(Stream stream)
		{
			m_currentfile = stream;
		}

		public Stream Open(bool ForWriting)
		{
			if (!m_currentfile.CanWrite && ForWriting)
				throw new InvalidOperationException(Central.Instance.Get<ILocalizeString>(Sole.Translator)["FileSaveFailed"]);
			m_currentfile?.Seek(0, SeekOrigin.Begin);
			return m_currentfile;
		}
	}

	/// <summary>
	/// Adds gzip over another IBaseStream; the gzip stream exists only between Open and Close.
	/// </summary>
	public class CompressedNetworkFile : IBaseStream
	{
		protected Stream m_gzip;
		protected IBaseStream m_base;

		public string FileName
		{
			get { return m_base.FileName; }
		}

		public CompressedNetworkFile(IBaseStream basestream)
		{
			m_base = basestream;
		}

		public bool CanSave()
		{
			return m_base.CanSave();
		}

		public bool CanWrite()
		{
			return m_base.CanWrite();
		}

		public void ClearFileName()
		{
			m_base.ClearFileName();
		}

		public void Close(bool bPhysical)
		{
			if (m_gzip != null)
			{
				// if we have written out the compression-stream we must properly close it before closing the file
				if (m_gzip is GZipOutputStream)
				{
					m_gzip.Flush();
					((GZipOutputStream)m_gzip).Finish();
				}
				// Dropping the reference keeps a later Close from finishing the same output stream
				// again.
				m_gzip = null;
			}
			m_base.Close(bPhysical);
		}

		public static Stream CompressedStream(Stream stream)
		{
			return new GZipOutputStream(stream);
		}

		public void CutLength()
		{
			m_base.CutLength();
		}

		public Stream Open(bool ForWriting)
		{
			Stream st = m_base.Open(ForWriting);
			// The direction decides the stream kind; Close tells the two apart by type to decide
			// whether a gzip trailer must be written.
			if (ForWriting == false)
				m_gzip = new GZipInputStream(st);
			else
				m_gzip = new GZipOutputStream(st);
			return m_gzip;
		}
	}

	/// <summary>
	/// Adds Rijndael encryption over another IBaseStream, using the static key and IV shared by
	/// every instance, with an 8-byte header in front of the ciphertext.
	/// </summary>
	public class EncryptedNetworkFile : IBaseStream
	{
		protected CryptoStream m_crpt;
		protected IBaseStream m_base;

		public static byte[] rijnKey = new byte[] {
			0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00,
			0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00
		};
		public static byte[] rijnIV = new byte[] {
			0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00,
			0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00
		};

		public string FileName
		{
			get { return m_base.FileName; }
		}

		public EncryptedNetworkFile(IBaseStream basestream)
		{
			m_base = basestream;
		}

		public bool CanSave()
		{
			return m_base.CanSave();
		}

		public bool CanWrite()
		{
			return m_base.CanWrite();
		}

		public void ClearFileName()
		{
			m_base.ClearFileName();
		}

		public void Close(bool bPhysical)
		{
			if (m_crpt != null)
			{
				try
				{
					// When encrypting, FlushFinalBlock writes the padded last block; without it
					// the stored data would be incomplete.
					m_crpt.FlushFinalBlock();
				}
				catch (Exception)
				{
					// A failure while writing still closes the underlying file and then rethrows;
					// a failure in read mode is ignored, and the close continues normally.
					if (m_crpt.CanWrite)
					{
						m_crpt = null;
						m_base.Close(bPhysical);
						throw;
					}
				}
				m_crpt = null;
			}
			m_base.Close(bPhysical);
		}

		public void CutLength()
		{
			m_base.CutLength();
		}

		public Stream Open(bool ForWriting)
		{
			Stream st = m_base.Open(ForWriting);
			// A new RijndaelManaged with its default settings is created on each Open; only the
			// key and IV are supplied.
			RijndaelManaged rijnd = new RijndaelManaged();
			byte[] hdr = new byte[] { 0x48, 0x50, 0x30, 0x30, 0x30, 0x30, 0x30, 0x30 }; // = HP000000
			byte[] hdrin = new byte[8];

			if (ForWriting == false)
			{
				// Consumes the 8 header bytes so that decryption starts at the ciphertext.
				st.Read(hdrin, 0, 8);
				m_crpt = new CryptoStream(st, rijnd.CreateDecryptor(rijnKey, rijnIV), CryptoStreamMode.Read);
			}
			else
			{
				// The header is written in the clear before the encrypting stream takes over.
				st.Write(hdr, 0, 8);
				m_crpt = new CryptoStream(st, rijnd.CreateEncryptor(rijnKey, rijnIV), CryptoStreamMode.Write);
			}
			return m_crpt;
		}

	}
}
