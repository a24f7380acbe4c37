/*
 * STAND-IN for Microsoft SQL Server, which can't be had here. It listens on 127.0.0.1 at the port
 * in SQLSERVER_STANDIN_PORT (14330 when unset) and speaks as much TDS 7.4 as System.Data.SqlClient
 * uses: PRELOGIN (answering that encryption is not supported, so the login stays in clear), LOGIN7
 * (any user and password), and SQL batches. Each batch runs on one SQLite database, the file in
 * SQLSERVER_STANDIN_DB (in memory when unset), and comes back as COLMETADATA, ROW and DONE tokens,
 * or as an ERROR token. Columns are typed from their declared types: int, smallint, tinyint,
 * bigint, bit, float/real/decimal, date/time and the rest as nvarchar. "CREATE PROCEDURE name
 * @a type, ... AS <select>" is kept, and a batch that names a procedure, with positional arguments
 * and then named ones, runs its select with them bound as parameters. The files named on the
 * command line are run at start, batch by batch between GO lines.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using Microsoft.Data.Sqlite;

static class Program
{
	static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 };
	static readonly Regex CreateProcedure = new Regex(@"^(?:\s*--[^\n]*)*\s*CREATE\s+PROC(?:EDURE)?\s+\[?(\w+)\]?(.*?)\bAS\b(.*)$", RegexOptions.IgnoreCase | RegexOptions.Singleline);
	static readonly Regex Call = new Regex(@"^(?:\s*--[^\n]*)*\s*(?:EXEC(?:UTE)?\s+)?\[?(\w+)\]?(.*)$", RegexOptions.IgnoreCase | RegexOptions.Singleline);
	static readonly Regex Argument = new Regex(@"\G\s*(?:(@\w+)\s*=\s*)?(N?'(?:[^']|'')*'|[^,]*?)\s*(?:,|$)", RegexOptions.Singleline);
	static SqliteConnection database;

	static void Main(string[] scripts)
	{
		int port = int.Parse(Environment.GetEnvironmentVariable("SQLSERVER_STANDIN_PORT") ?? "14330");
		database = new SqliteConnection("Data Source=" + (Environment.GetEnvironmentVariable("SQLSERVER_STANDIN_DB") ?? ":memory:"));
		database.Open();
		using (SqliteCommand procedures = database.CreateCommand())
		{
			procedures.CommandText = "CREATE TABLE IF NOT EXISTS standin_procedures (name TEXT PRIMARY KEY COLLATE NOCASE, parameters TEXT, body TEXT)";
			procedures.ExecuteNonQuery();
		}
		foreach (string script in scripts)
			foreach (string batch in Regex.Split(File.ReadAllText(script), @"^\s*GO\s*$", RegexOptions.Multiline | RegexOptions.IgnoreCase))
				if (batch.Trim() != "")
					Run(batch);

		TcpListener listener = new TcpListener(IPAddress.Loopback, port);
		listener.Start();
		Console.WriteLine("SQL Server stand-in listening on 127.0.0.1," + port);
		while (true)
		{
			TcpClient client = listener.AcceptTcpClient();
			new Thread(() => Serve(client)) { IsBackground = true }.Start();
		}
	}

	static void Run(string batch)
	{
		using (SqliteCommand command = Prepare(batch))
			command.ExecuteNonQuery();
	}

	static void Serve(TcpClient client)
	{
		using (client)
		using (NetworkStream stream = client.GetStream())
		{
			try
			{
				byte type;
				byte[] message;
				while ((message = ReadMessage(stream, out type)) != null)
				{
					MemoryStream reply = new MemoryStream();
					BinaryWriter w = new BinaryWriter(reply, Encoding.Unicode);
					switch (type)
					{
						case 0x12: PreLogin(w); break;
						case 0x10: Login(w); break;
						case 0x01: Batch(w, message); break;
						case 0x06: Done(w, 0x20, 0); break;
						default: Error(w, "The stand-in takes SQL batches only (TDS message type " + type + ")."); break;
					}
					WriteMessage(stream, reply.ToArray());
				}
			}
			catch (IOException)
			{
			}
		}
	}

	static byte[] ReadMessage(Stream stream, out byte type)
	{
		MemoryStream body = new MemoryStream();
		type = 0;
		while (true)
		{
			byte[] header = ReadExactly(stream, 8);
			if (header == null)
				return null;
			type = header[0];
			body.Write(ReadExactly(stream, (header[2] << 8 | header[3]) - 8));
			if ((header[1] & 0x01) != 0)
				return body.ToArray();
		}
	}

	static byte[] ReadExactly(Stream stream, int count)
	{
		byte[] buffer = new byte[count];
		for (int read = 0, chunk; read < count; read += chunk)
			if ((chunk = stream.Read(buffer, read, count - read)) == 0)
				return null;
		return buffer;
	}

	// A tabular result, in packets of the 4096 bytes agreed at login.
	static void WriteMessage(Stream stream, byte[] body)
	{
		int offset = 0;
		do
		{
			int size = Math.Min(4096 - 8, body.Length - offset);
			bool last = offset + size == body.Length;
			stream.Write(new byte[] { 0x04, (byte)(last ? 0x01 : 0x00), (byte)((size + 8) >> 8), (byte)(size + 8), 0, 0, 1, 0 });
			stream.Write(body, offset, size);
			offset += size;
		} while (offset < body.Length);
	}

	static void PreLogin(BinaryWriter w)
	{
		// VERSION, ENCRYPTION (2: not supported), INSTOPT and MARS, each as token, offset, length.
		byte[][] options = { new byte[] { 11, 0, 0x0C, 0x38, 0, 0 }, new byte[] { 0x02 }, new byte[] { 0 }, new byte[] { 0 } };
		byte[] tokens = { 0, 1, 2, 4 };
		int offset = options.Length * 5 + 1;
		for (int i = 0; i < options.Length; i++)
		{
			w.Write(tokens[i]);
			w.Write(new byte[] { (byte)(offset >> 8), (byte)offset, 0, (byte)options[i].Length });
			offset += options[i].Length;
		}
		w.Write((byte)0xFF);
		foreach (byte[] option in options)
			w.Write(option);
	}

	static void Login(BinaryWriter w)
	{
		Token(w, 0xE3, t => { t.Write((byte)1); BVarchar(t, "master"); BVarchar(t, "master"); });
		Token(w, 0xE3, t => { t.Write((byte)7); t.Write((byte)Collation.Length); t.Write(Collation); t.Write((byte)0); });
		Token(w, 0xAD, t => { t.Write((byte)1); t.Write(new byte[] { 0x74, 0, 0, 0x04 }); BVarchar(t, "SQL Server stand-in"); t.Write(new byte[] { 11, 0, 0x0C, 0x38 }); });
		// The packet size is fixed at 4096 and the client's LOGIN7 is never read, so any size the
		// client asks for is ignored. SQL Server answers with the size the client requested.
		Token(w, 0xE3, t => { t.Write((byte)4); BVarchar(t, "4096"); BVarchar(t, "4096"); });
		Done(w, 0, 0);
	}

	static void Batch(BinaryWriter w, byte[] message)
	{
		int headers = BitConverter.ToInt32(message, 0);
		string sql = Encoding.Unicode.GetString(message, headers, message.Length - headers);
		MemoryStream results = new MemoryStream();
		BinaryWriter r = new BinaryWriter(results, Encoding.Unicode);
		try
		{
			lock (database)
				using (SqliteCommand command = Prepare(sql))
				using (SqliteDataReader reader = command.ExecuteReader())
				{
					do
						if (reader.FieldCount > 0)
							ResultSet(r, reader);
					while (reader.NextResult());
					if (reader.RecordsAffected >= 0)
						Done(r, 0x10, reader.RecordsAffected);
					else
						Done(r, 0, 0);
				}
			w.Write(results.ToArray());
		}
		catch (Exception e)
		{
			Error(w, e.Message);
		}
	}

	// The command for a batch: the select of a procedure that it names, a procedure's definition
	// kept, or the batch as it is.
	static SqliteCommand Prepare(string sql)
	{
		SqliteCommand command = database.CreateCommand();
		Match create = CreateProcedure.Match(sql);
		Match call = Call.Match(sql);
		if (create.Success)
		{
			command.CommandText = "INSERT OR REPLACE INTO standin_procedures VALUES ($name, $parameters, $body)";
			command.Parameters.AddWithValue("$name", create.Groups[1].Value);
			// Only the parameter names are kept and their declared types are dropped, so arguments
			// go in as Literal parses them. SQL Server converts each argument to its parameter's
			// declared type.
			command.Parameters.AddWithValue("$parameters", string.Join(",", Regex.Matches(create.Groups[2].Value, @"@\w+")));
			command.Parameters.AddWithValue("$body", create.Groups[3].Value);
			return command;
		}

		command.CommandText = "SELECT parameters, body FROM standin_procedures WHERE name = $name";
		command.Parameters.AddWithValue("$name", call.Groups[1].Value);
		string[] procedure = null;
		using (SqliteDataReader found = command.ExecuteReader())
			if (found.Read())
				procedure = new[] { found.GetString(0), found.GetString(1) };
		command.Parameters.Clear();
		if (procedure == null)
		{
			command.CommandText = sql;
			return command;
		}

		string[] names = procedure[0].Split(',', StringSplitOptions.RemoveEmptyEntries);
		object[] values = new object[names.Length];
		int position = 0;
		bool named = false;
		string arguments = call.Groups[2].Value.Trim();
		for (Match argument = Argument.Match(arguments); argument.Success && arguments != "" && argument.Index < arguments.Length; argument = argument.NextMatch(), position++)
		{
			// As in SQL Server, once an argument is named every later one must be named too.
			named |= argument.Groups[1].Success;
			if (named && !argument.Groups[1].Success)
				throw new ArgumentException("Parameter " + (position + 1) + " of " + call.Groups[1].Value + " follows a named one and must be named too.");
			int index = argument.Groups[1].Success ? Array.FindIndex(names, n => n.Equals(argument.Groups[1].Value, StringComparison.OrdinalIgnoreCase)) : position;
			if (index < 0 || index >= names.Length)
				throw new ArgumentException("Procedure " + call.Groups[1].Value + " has no parameter " + (argument.Groups[1].Success ? argument.Groups[1].Value : "at position " + (position + 1)) + ".");
			values[index] = Literal(argument.Groups[2].Value);
		}
		command.CommandText = procedure[1];
		for (int i = 0; i < names.Length; i++)
			command.Parameters.AddWithValue(names[i], values[i] ?? DBNull.Value);
		return command;
	}

	static object Literal(string text)
	{
		if (text.StartsWith("N'") || text.StartsWith("'"))
			return text.Substring(text.IndexOf('\'') + 1, text.Length - text.IndexOf('\'') - 2).Replace("''", "'");
		if (text.Equals("NULL", StringComparison.OrdinalIgnoreCase))
			return DBNull.Value;
		double number;
		return double.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, out number) ? (object)number : text;
	}

	// I int, S smallint, B tinyint, L bigint, ? bit, F float, D datetime, N nvarchar.
	static char Kind(string declared)
	{
		string type = declared.ToLowerInvariant();
		if (type.Contains("bigint")) return 'L';
		if (type.Contains("smallint")) return 'S';
		if (type.Contains("tinyint")) return 'B';
		if (type.StartsWith("bit")) return '?';
		if (type.Contains("int")) return 'I';
		// Decimal, numeric and money columns go out in the same 8-byte float form as float. SQL
		// Server sends them in their own decimal and money types.
		if (Regex.IsMatch(type, "float|real|double|decimal|numeric|money")) return 'F';
		if (type.Contains("date") || type.Contains("time")) return 'D';
		return 'N';
	}

	static void ResultSet(BinaryWriter w, SqliteDataReader reader)
	{
		char[] kinds = new char[reader.FieldCount];
		w.Write((byte)0x81);
		w.Write((ushort)kinds.Length);
		for (int i = 0; i < kinds.Length; i++)
		{
			kinds[i] = Kind(reader.GetDataTypeName(i));
			w.Write(0u);
			w.Write((ushort)0x0001);
			switch (kinds[i])
			{
				case 'I': w.Write(new byte[] { 0x26, 4 }); break;
				case 'S': w.Write(new byte[] { 0x26, 2 }); break;
				case 'B': w.Write(new byte[] { 0x26, 1 }); break;
				case 'L': w.Write(new byte[] { 0x26, 8 }); break;
				case '?': w.Write(new byte[] { 0x68, 1 }); break;
				case 'F': w.Write(new byte[] { 0x6D, 8 }); break;
				case 'D': w.Write(new byte[] { 0x6F, 8 }); break;
				default: w.Write((byte)0xE7); w.Write((ushort)8000); w.Write(Collation); break;
			}
			BVarchar(w, reader.GetName(i));
		}

		long rows = 0;
		for (; reader.Read(); rows++)
		{
			w.Write((byte)0xD1);
			for (int i = 0; i < kinds.Length; i++)
			{
				object value = reader.GetValue(i);
				if (value is DBNull)
				{
					if (kinds[i] == 'N') w.Write((ushort)0xFFFF); else w.Write((byte)0);
					continue;
				}
				CultureInfo invariant = CultureInfo.InvariantCulture;
				switch (kinds[i])
				{
					case 'I': w.Write((byte)4); w.Write(Convert.ToInt32(value, invariant)); break;
					case 'S': w.Write((byte)2); w.Write(Convert.ToInt16(value, invariant)); break;
					case 'B': w.Write((byte)1); w.Write(Convert.ToByte(value, invariant)); break;
					case 'L': w.Write((byte)8); w.Write(Convert.ToInt64(value, invariant)); break;
					case '?': w.Write((byte)1); w.Write((byte)(Convert.ToInt64(value, invariant) != 0 ? 1 : 0)); break;
					case 'F': w.Write((byte)8); w.Write(Convert.ToDouble(value, invariant)); break;
					case 'D':
						DateTime date = Convert.ToDateTime(value, invariant);
						w.Write((byte)8);
						w.Write((date.Date - new DateTime(1900, 1, 1)).Days);
						w.Write((uint)Math.Round(date.TimeOfDay.TotalMilliseconds * 0.3));
						break;
					default:
						byte[] text = Encoding.Unicode.GetBytes(Convert.ToString(value, invariant));
						w.Write((ushort)text.Length);
						w.Write(text);
						break;
				}
			}
		}
		Done(w, 0x11, rows);
	}

	static void Error(BinaryWriter w, string message)
	{
		Token(w, 0xAA, t =>
		{
			// Every error goes out with the same fixed fields, and only the SQLite message varies.
			// SQL Server reports the number and severity of the particular error.
			t.Write(50000);
			t.Write((byte)1);
			t.Write((byte)16);
			t.Write((ushort)message.Length);
			t.Write(Encoding.Unicode.GetBytes(message));
			BVarchar(t, "standin");
			BVarchar(t, "");
			t.Write(1);
		});
		Done(w, 0x02, 0);
	}

	static void Done(BinaryWriter w, ushort status, long rows)
	{
		w.Write((byte)0xFD);
		w.Write(status);
		w.Write((ushort)0);
		w.Write(rows);
	}

	static void Token(BinaryWriter w, byte token, Action<BinaryWriter> write)
	{
		MemoryStream body = new MemoryStream();
		write(new BinaryWriter(body, Encoding.Unicode));
		w.Write(token);
		w.Write((ushort)body.Length);
		w.Write(body.ToArray());
	}

	static void BVarchar(BinaryWriter w, string text)
	{
		w.Write((byte)text.Length);
		w.Write(Encoding.Unicode.GetBytes(text));
	}
}
