using System;
using System.IO;

namespace C1.Win.C1Spell
{
	internal class DataFile
	{
		#region Fields

		/// <summary>
		/// The single stream that every reader and writer below wraps; each of them moves its
		/// position.
		/// </summary>
		FileStream		m_stream;
		StreamReader	m_reader;
		BinaryReader	m_breader;	
		BinaryWriter	m_bwriter;	
		StreamWriter	m_writer;
		string			m_filePath;
		/// <summary>
		/// Read by Open: when false, only m_stream is opened, and the Create* methods can add
		/// wrappers afterwards.
		/// </summary>
		bool			m_createReaders;

		#endregion

		#region Constructors
		public DataFile()
		{
			InitializeFields();	
		}
		public DataFile(string filePath)
		{
			InitializeFields();	
			m_filePath = filePath;
		}
		#endregion

		#region Private
		/// <summary>
		/// FilePath starts empty, which Open rejects, so an object built with the parameterless
		/// constructor needs FilePath set before any open.
		/// </summary>
		private void InitializeFields()
		{
			m_stream = null;
			m_reader = null;
			m_breader = null;
			m_bwriter = null;
			m_writer = null;
			m_filePath = "";
		}
		#endregion

		#region Public File methods
		public	CheckMode Open(FileMode mode, FileAccess access, FileShare share)
		{
			if( m_filePath == "")
				throw new	Exception("File path is not initialized.");

			//	check file mode
			bool	allowCreate = false;
			// Only these four modes can create a missing file; for Open and Truncate, a missing
			// file ends at the NOT_EXISTS check below without an exception.
			if( mode == FileMode.CreateNew	||	
				mode == FileMode.Create		||
				mode == FileMode.OpenOrCreate ||
				mode == FileMode.Append	)
				allowCreate = true;

						
			if( File.Exists(m_filePath) == false && allowCreate == false)
				return	CheckMode.NOT_EXISTS;

			// Any exception from the FileStream constructor, not only an access error, is reported
			// as PERMISSION_DENIED. m_stream is not assigned when the constructor throws, so the
			// Close here acts on whatever stream it held before this call.
			try
			{
				m_stream = new FileStream(m_filePath, mode, access, share );
			}
			catch
			{
				if(m_stream != null)
					m_stream.Close();

				return CheckMode.PERMISSION_DENIED;
			}

			if( m_createReaders == false)
				return	CheckMode.OK;

			// The wrappers follow the access: Read gets both readers, Write both writers,
			// ReadWrite all four.
			switch( access )
			{
				case FileAccess.Read:
					m_reader	= new StreamReader(m_stream);
					m_breader	= new BinaryReader(m_stream );
					break;
				case FileAccess.ReadWrite:
					m_reader	= new StreamReader(m_stream);
					m_breader	= new BinaryReader(m_stream );
					m_writer	= new StreamWriter(m_stream );
					m_bwriter	= new BinaryWriter( m_stream );
					break;
				case FileAccess.Write:
					m_writer	= new StreamWriter(m_stream );
					m_bwriter	= new BinaryWriter( m_stream );
					break;
			}

			return	CheckMode.OK;
		}
		/// <summary>
		/// Each helper stores createReaders first because Open reads m_createReaders. FileMode.Open
		/// means a missing file gives NOT_EXISTS.
		/// </summary>
		public	CheckMode OpenForRead(bool createReaders)
		{
			m_createReaders = createReaders;
			return	Open(FileMode.Open,
				FileAccess.Read, FileShare.Read);
		}
		/// <summary>
		/// FileMode.Open here, so the file must already exist; CreateOrOpenWrite and CreateForWrite
		/// create it instead.
		/// </summary>
		public	CheckMode OpenForWrite(bool createReaders)
		{
			m_createReaders = createReaders;
			return Open(FileMode.Open,
				FileAccess.Write, FileShare.Write);
		}

		public	CheckMode CreateOrOpenReadWrite(bool createReaders)
		{
			m_createReaders = createReaders;
			return Open(FileMode.OpenOrCreate, 
				FileAccess.ReadWrite, FileShare.ReadWrite);
		}
		public	CheckMode CreateOrOpenWrite(bool createReaders)
		{
			m_createReaders = createReaders;
			return Open(FileMode.OpenOrCreate, 
				FileAccess.Write, FileShare.Write);
		}
		/// <summary>
		/// FileMode.Create truncates an existing file to zero length before any write.
		/// </summary>
		public	CheckMode CreateForWrite(bool createReaders)
		{
			m_createReaders = createReaders;
			return Open(FileMode.Create, 
				FileAccess.Write, FileShare.Write);
		}




		#endregion

		#region Public read methods

		/// <summary>
		/// Reads straight from the base stream, bypassing the StreamReader buffer; m_reader is
		/// needed only to reach that stream. The array always has count elements and actRead says
		/// how many are filled. On a 12-byte file, start 10 and count 4 give a 4-byte array holding
		/// bytes 10 and 11 first, with actRead 2. Start 12 gives actRead 0 and null, and a count of
		/// 0 also returns null.
		/// </summary>
		public	byte[] ReadBytesAt(long start, long count, out long actRead)
		{
			if( start < 0 || count < 0)
				throw new	ArgumentOutOfRangeException();

			// check stream read
			if( m_reader == null)
				throw new	Exception("StreamReader is not initialized.");
			
			byte[] byteReadData;
			uint	ui = checked((uint)count);
			byteReadData	= new byte[ui];
			//	each start position
			m_reader.BaseStream.Seek(start,SeekOrigin.Begin);
			
			actRead			= m_reader.BaseStream.Read(byteReadData, 0, (int)count);

			if(actRead <= 0)
				return null;

			return	byteReadData;
			
		}
		/// <summary>
		/// Same as ReadBytesAt but reads from the current position, wherever the last read, write
		/// or seek on m_stream left it.
		/// </summary>
		public	byte[] ReadBytes(long count, out long actRead)
		{
			if( count < 0)
				throw new	ArgumentOutOfRangeException();

			// check stream read
			if( m_reader == null)
				throw new	Exception("StreamReader is not initialized.");

			byte[]	byteReadData;
			uint	ui = checked((uint)count);
			byteReadData	= new byte[ui];
			actRead =  m_reader.BaseStream.Read( byteReadData, 0, (int)count);
			if(actRead <= 0)
				return null;

			return	byteReadData;
		}

		/// <summary>
		/// Goes through BinaryReader.ReadBytes, which returns fewer than count bytes when the
		/// stream ends first.
		/// </summary>
		public	byte[] ReadRawBytes( long start, int count)
		{
			return	((byte[])Read( start, count, Phase.p_bytes ));
		}
		/// <summary>
		/// -1 tells Read not to seek, so this reads at the current position; every parameterless
		/// Read* overload below works the same way.
		/// </summary>
		public	byte[]	ReadRawBytes(int count)
		{
			return ReadRawBytes( -1, count);
		}
		public	char[] ReadRawChars( long start, int count )
		{
			return	((char[])Read( start, count, Phase.p_chars));
		}
		public	char[] ReadRawChars(int count)
		{
			return ReadRawChars( -1, count );
		}
		/// <summary>
		/// Values use BinaryReader's little-endian layout: ReadInt16(6) seeks to byte 6, reads
		/// bytes 6 and 7 and leaves the position at 8.
		/// </summary>
		public	short ReadInt16(long start)
		{
			return ((short)Read( start, 0, Phase.p_short));
		}
		public	short ReadInt16()
		{
			return ReadInt16( -1 );
		}
		public	int ReadInt32( long start )
		{
			return (int)Read(start, 0,Phase.p_int );
		}
		public	int	ReadInt32()
		{
			return ReadInt32( -1 );
		}
		public	long ReadInt64( long start )
		{
			return (long)Read( start, 0, Phase.p_long);
		}
		public	long ReadInt64()
		{
			return ReadInt64( -1);
		}
		public	bool ReadBoolean( long start )
		{
			return (bool)Read( start, 0,Phase.p_bool);
		}
		public	bool ReadBoolean()
		{
			return ReadBoolean( -1);
		}
		public	float ReadSingle( long start)
		{
			return (float)Read( start, 0, Phase.p_float);
		}
		public	float ReadSingle()
		{
			return ReadSingle( -1);
		}
		public	double ReadDouble( long start)
		{
			return (double)Read( start, 0, Phase.p_double);
		}
		public	double ReadDouble()
		{
			return ReadDouble(-1);
		}
		public	byte ReadByte( long start)
		{
			return (byte)Read(start,0,Phase.p_byte);
		}
		public	byte ReadByte()
		{
			return ReadByte(-1);
		}
		public	char ReadChar( long start)
		{
			return (char)Read( start,0, Phase.p_char);
		}
		public	char ReadChar()
		{
			return ReadChar(-1);
		}		

		/// <summary>
		/// Shared body of the typed reads. It seeks only when start is 0 or more, then reads one
		/// value of the kind valueType names and returns it boxed for the caller to unbox. If
		/// valueType matches no case, the plain object created below comes back and the caller's
		/// cast throws InvalidCastException. Past the end of the stream, the single-value
		/// BinaryReader calls throw EndOfStreamException.
		/// </summary>
		private object Read(long start, int count, Phase valueType)
		{
			// check stream read
			if( m_breader == null )
				throw new	Exception("BinaryReader is not initialized.");

			if( start >= 0 )
				m_breader.BaseStream.Seek(start, SeekOrigin.Begin);
			
			object	data = new object();			
			switch( valueType )
			{
				case Phase.p_bool:
					data = m_breader.ReadBoolean();
					break;
				case Phase.p_int :
					data = m_breader.ReadInt32();
					break;
				case Phase.p_long :
					data = m_breader.ReadInt64();
					break;
				case Phase.p_short :
					data = m_breader.ReadInt16();
					break;
				case Phase.p_float :
					data = m_breader.ReadSingle();
					break;
				case Phase.p_double :
					data = m_breader.ReadDouble();
					break;
				case Phase.p_byte :
					data = m_breader.ReadByte();
					break;
				case Phase.p_char :
					data = m_breader.ReadChar();
					break;
				case Phase.p_bytes	:
					data = m_breader.ReadBytes(count);
					break;
				case Phase.p_chars	:
					data = m_breader.ReadChars(count);
					break;				
			}

			return data;

		}




		#endregion
		#region	Public write methods
		/// <summary>
		/// Needs a BinaryReader: m_breader is used without the null check the other binary members
		/// make. PeekChar decodes the next character without consuming it and gives -1 at the end
		/// of the stream.
		/// </summary>
		public	bool	IsBinaryEndOfStream()
		{
			if( m_breader.PeekChar() != -1)
				return false;

			return true;
		}
		/// <summary>
		/// Position of the shared stream, so it also reflects text reads and writes.
		/// </summary>
		public	long	GetBinaryPosition()
		{
			return	m_breader.BaseStream.Position;
		}
		/// <summary>
		/// Writes always take an explicit offset; there is no current-position form, because Write
		/// rejects a negative start.
		/// </summary>
		public void WriteInt16( long start, short para)
		{
			Write( start, para, Phase.p_short );
		}

		public void WriteInt32( long start, int para)
		{
			Write( start, para, Phase.p_int);
		}
		public void WriteInt64( long start, long para)
		{
			Write( start, para, Phase.p_long );
		}
		public void WriteBoolean( long start, bool para)
		{
			Write(start, para, Phase.p_bool );
		}
		public void WriteByte( long start, byte para)
		{
			Write( start, para, Phase.p_byte );
		}
		public void WriteBytes( long start, byte[] para )
		{
			Write( start, para, Phase.p_bytes );
		}
		public void	WriteChar( long start, char para)
		{
			Write( start, para, Phase.p_char );
		}
		public void WriteChars( long start, char[] para)
		{
			Write( start, para, Phase.p_chars );
		}
		public void WriteDouble( long start, double para )
		{
			Write( start, para, Phase.p_double);
		}
		public void WriteSingle(long start, float para)
		{
			Write( start, para, Phase.p_float );
		}
		/// <summary>
		/// The object parameter is unboxed by the cast for valueType, so each public Write* method
		/// must pass the matching type, as WriteInt16 passes a short for p_short. Writing past the
		/// end lengthens the file. Flushing after every value pushes the bytes into the stream
		/// before any other wrapper reads or moves it.
		/// </summary>
		private	void	Write( long start, object para, Phase valueType )
		{
			if( start < 0 )
				throw new	ArgumentOutOfRangeException();

			// check stream write
			if(m_bwriter == null )
				throw new	Exception("BinaryWriter is not initialized.");

			// stream go ahead position
			m_bwriter.BaseStream.Seek( start, SeekOrigin.Begin);

			//	select data type.
			switch( valueType )
			{
				case Phase.p_short:
					m_bwriter.Write( (short)para);
					break;
				case Phase.p_int :
					m_bwriter.Write( (int)para);
					break;
				case Phase.p_long :
					m_bwriter.Write( (long)para);
					break;
				case Phase.p_bool :
					m_bwriter.Write( (bool)para);
					break;
				case Phase.p_byte :
					m_bwriter.Write( (byte)para);
					break;
				case Phase.p_bytes :
					m_bwriter.Write( (byte[])para);
					break;
				case Phase.p_char :
					m_bwriter.Write( (char)para);
					break;
				case Phase.p_chars :
					m_bwriter.Write( (char[])para);
					break;
				case Phase.p_double :
					m_bwriter.Write( (double)para);
					break;
				case Phase.p_float :
					m_bwriter.Write( (float)para);
					break;
			}

			//	flush
			m_bwriter.Flush();
		}
		#endregion

		#region Public seek methods
		/// <summary>
		/// Binary seeks move the shared stream but leave any StreamReader buffer as it is, so later
		/// text reads may still return data buffered earlier; the Text seek methods below discard
		/// that buffer.
		/// </summary>
		public	long	SeekBinaryStart()
		{
			// check binaryreader stream
			if( m_breader == null)
				throw new	Exception("BinaryReader is not initialized.");

			return	m_breader.BaseStream.Seek(0, SeekOrigin.Begin);
		}
		public	long	SeekBinaryEnd()
		{
			//	check binary reader stream
			if( m_breader == null)
				throw new	Exception("BinaryReader is not initialized.");

			return	m_breader.BaseStream.Seek( 0, SeekOrigin.End );
		}
		public	long	SeekBinary(long position)
		{
			if( position < 0)
				throw new	ArgumentOutOfRangeException();

			// check binary reader
			if( m_breader == null )
				throw new	Exception("BinaryReader is not initialized.");

			return	m_breader.BaseStream.Seek( position, SeekOrigin.Begin );		
		
		}

		/// <summary>
		/// DiscardBufferedData drops characters the StreamReader already read ahead, so the next
		/// text read starts at the new position.
		/// </summary>
		public	long	SeekTextStart()
		{
			// check stream reader
			if( m_reader == null)
				throw new	Exception("StreamReader is not initialized.");

			m_reader.DiscardBufferedData();
			return	m_reader.BaseStream.Seek(0, SeekOrigin.Begin);
		}
		public	long	SeekTextEnd()
		{
			// check stream reader
			if( m_reader == null)
				throw new	Exception("StreamReader is not initialized.");

			m_reader.DiscardBufferedData();
			return	m_reader.BaseStream.Seek( 0, SeekOrigin.End);
		}
		public long 	SeekText(long position)
		{
			if( position < 0)
				throw new	ArgumentOutOfRangeException();

			//	check reader
			if( m_reader == null)
				throw new	Exception("StreamReader is not initialized.");

			m_reader.DiscardBufferedData();
			return	m_reader.BaseStream.Seek(position, SeekOrigin.Begin );		
		
		}

		/// <summary>
		/// Peek returns -1 once no characters are left in either the buffer or the stream.
		/// </summary>
		public	bool	HasTextRemaining()
		{
			// check stream reader
			if( m_reader == null)
				throw new	Exception("StreamReader is not initialized.");
			if( m_reader.Peek() <= -1)
				return false;

			return true;
		}
		public	string	ReadFirstLine()
		{
			//	check stream reader
			if( m_reader == null)
				throw new	Exception("StreamReader is not initialized.");

			// Seeking the base stream does not clear the StreamReader buffer, so the buffer is
			// discarded before reading the first line.
			m_reader.DiscardBufferedData();
			m_reader.BaseStream.Seek(0, SeekOrigin.Begin);
			return	m_reader.ReadLine();	
		}
		/// <summary>
		/// Reads from the StreamReader's buffer, which may run ahead of the base stream position;
		/// returns null at the end of the text.
		/// </summary>
		public	string	ReadLine()
		{
			//	check stream reader
			if( m_reader == null)
				throw new	Exception("StreamReader is not initialized.");


			return m_reader.ReadLine();
		}
		/// <summary>
		/// Returns the length in bytes, taken as the end position, and leaves the shared stream
		/// there without discarding the text buffer.
		/// </summary>
		public long GetTextLength()
		{
			//	check reader
			if( m_reader == null)
				throw new	Exception("StreamReader is not initialized.");

			return	m_reader.BaseStream.Seek( 0, SeekOrigin.End);
		}
		public	void	AppendNewLine()
		{
			//	check writer
			if( m_writer == null)
				throw new	Exception("StreamWriter is not initialized.");

			m_writer.BaseStream.Seek(0, SeekOrigin.End);
			m_writer.WriteLine();
			m_writer.Flush();
		}
		/// <summary>
		/// Seeks to the end so each line is appended whatever the current position, and flushes so
		/// the text reaches the stream before another wrapper moves it.
		/// </summary>
		public	void	AppendLine(string	para)
		{
			//	check writer
			if( m_writer == null)
				throw new	Exception("StreamWriter is not initialized.");

			m_writer.BaseStream.Seek(0, SeekOrigin.End);
			m_writer.WriteLine(para);
			m_writer.Flush();
		}
		#endregion

		#region	Public properities
		/// <summary>
		/// Open throws while this is empty; changing it does not affect a stream that is already
		/// open.
		/// </summary>
		public	string	FilePath
		{
			get{ return m_filePath; }
			set{ m_filePath = value; }
		}
		/// <summary>
		/// The Open* and Create* helpers overwrite this with their argument.
		/// </summary>
		public bool		CreateReaders
		{
			get{ return m_createReaders; }
			set{ m_createReaders = value;}
		}
		#endregion
		
		#region Public Open
		/// <summary>
		/// Each of these wraps m_stream, so an Open call must have succeeded first; they let a file
		/// opened with createReaders false get only the wrappers it needs.
		/// </summary>
		public	void CreateTextReader()
		{
			m_reader	= new StreamReader(m_stream);
		}
		public void CreateBinaryReader()
		{
			m_breader	= new BinaryReader(m_stream );
		}
		public void CreateTextWriter()
		{
			m_writer	= new StreamWriter( m_stream );
		}
		public void CreateBinaryWriter()
		{
			m_bwriter	= new BinaryWriter( m_stream );
		}
		#endregion

		#region Public close
		/// <summary>
		/// A StreamReader, BinaryReader or writer closes the stream it wraps when closed, so each
		/// of these Close methods, once it finds its wrapper set, also closes m_stream for the
		/// other wrappers.
		/// </summary>
		public void CloseTextReader()
		{
			// current open steream reader
			if( m_reader != null)
			{
				m_reader.Close();
				m_reader	= null;
			}
		}
		public void CloseBinaryReader()
		{
			// current open binary reader
			if( m_breader != null)
			{
				m_breader.Close();
				m_breader = null;
			}
		}
		public void	CloseTextWriter()
		{
				// current open stream writer
			if( m_writer != null)
			{
				m_writer.Close();
				m_writer = null;
			}
		}
		public void CloseBinaryWriter()
		{
			// current open binary writer
			if( m_bwriter != null)
			{
				m_bwriter.Close();
				m_bwriter = null;
			}
		}
		/// <summary>
		/// Closes writers before readers, so a writer's Flush on close runs while the stream is
		/// still open.
		/// </summary>
		public void Close()
		{		
			// current open close all stream
			CloseTextWriter();
			CloseBinaryWriter();
			CloseTextReader();
			CloseBinaryReader();
			
			//	current close file stream
			if( m_stream != null)
			{
				// m_stream may already be closed by a wrapper above; calling Close again on a
				// FileStream does not throw. Clearing it to null lets Open run again.
				m_stream.Close();
				m_stream = null;
			}
			
		}
		#endregion
	}
}
