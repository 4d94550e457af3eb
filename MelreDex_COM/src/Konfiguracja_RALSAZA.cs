/*
 * Per-program, per-workstation settings kept in one row of dbo.ralsaza_Konfiguracja, keyed by
 * kf_PrgId and kf_Stanowisko. The row has fixed slots: 7 bools stored as int, 5 strings, 10 ints
 * and 4 decimals, each exposed through a property that indexes an array. The constructor loads the
 * row. If the select fails it tries to create the table; if no row exists, the defaults (false,
 * "", 0, 0) remain. WriteConfig sends every slot in a parameterized UPDATE and falls back to
 * INSERT when no row was updated. Column names are built from a prefix plus a 1-based index in the
 * reader, the table creator and the writer, so the array lengths must match the counts in
 * UtworzTabele.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;

namespace MelreDex_COM
{
	/// <summary>
	/// Konfiguracja programu zapisana w bazie GT, jeden wiersz na program i stanowisko w tabeli
	/// dbo.ralsaza_Konfiguracja (zakładanej, gdy jej brak). DefaultData = true, gdy wiersza jeszcze nie było.
	/// </summary>
	public class Konfiguracja_RALSAZA
	{
		private const string Tabela = "dbo.ralsaza_Konfiguracja";
		private readonly SqlConnection conn;
		private readonly int stanowisko;
		private readonly int program;
		/// <summary>
		/// The array lengths set the slot counts and must equal the 7, 5, 10 and 4 columns created
		/// in UtworzTabele; vStr starts with "" so unread strings are not null.
		/// </summary>
		private readonly bool[] vBool = new bool[7];
		private readonly string[] vStr = new string[] { "", "", "", "", "" };
		private readonly int[] vInt = new int[10];
		private readonly decimal[] vMoney = new decimal[4];

		/// <summary>
		/// Stays true when no row was found or the table was just created; it becomes false only
		/// after a row is loaded.
		/// </summary>
		public bool DefaultData = true;

		public bool VBool1 { get => vBool[0]; set => vBool[0] = value; }
		public bool VBool2 { get => vBool[1]; set => vBool[1] = value; }
		public bool VBool3 { get => vBool[2]; set => vBool[2] = value; }
		public bool VBool4 { get => vBool[3]; set => vBool[3] = value; }
		public bool VBool5 { get => vBool[4]; set => vBool[4] = value; }
		public bool VBool6 { get => vBool[5]; set => vBool[5] = value; }
		public bool VBool7 { get => vBool[6]; set => vBool[6] = value; }
		public string VStr1 { get => vStr[0]; set => vStr[0] = value; }
		public string VStr2 { get => vStr[1]; set => vStr[1] = value; }
		public string VStr3 { get => vStr[2]; set => vStr[2] = value; }
		public string VStr4 { get => vStr[3]; set => vStr[3] = value; }
		public string VStr5 { get => vStr[4]; set => vStr[4] = value; }
		public int VInt1 { get => vInt[0]; set => vInt[0] = value; }
		public int VInt2 { get => vInt[1]; set => vInt[1] = value; }
		public int VInt3 { get => vInt[2]; set => vInt[2] = value; }
		public int VInt4 { get => vInt[3]; set => vInt[3] = value; }
		public int VInt5 { get => vInt[4]; set => vInt[4] = value; }
		public int VInt6 { get => vInt[5]; set => vInt[5] = value; }
		public int VInt7 { get => vInt[6]; set => vInt[6] = value; }
		public int VInt8 { get => vInt[7]; set => vInt[7] = value; }
		public int VInt9 { get => vInt[8]; set => vInt[8] = value; }
		public int VInt10 { get => vInt[9]; set => vInt[9] = value; }
		public decimal VMoney1 { get => vMoney[0]; set => vMoney[0] = value; }
		public decimal VMoney2 { get => vMoney[1]; set => vMoney[1] = value; }
		public decimal VMoney3 { get => vMoney[2]; set => vMoney[2] = value; }
		public decimal VMoney4 { get => vMoney[3]; set => vMoney[3] = value; }

		/// <summary>
		/// The same transaction is used for both the read and a possible table creation.
		/// </summary>
		public Konfiguracja_RALSAZA(SqlConnection conn, int stanowisko, int program, SqlTransaction trans)
		{
			this.conn = conn;
			this.stanowisko = stanowisko;
			this.program = program;
			DataTable dt = new DataTable();
			// Any false result from sql_Select, not only a missing table, leads to a CREATE TABLE
			// attempt.
			if (!Wspolne_RALSAZA.sql_Select(conn, true, dt, "SELECT * FROM " + Tabela + " WHERE kf_PrgId=@prg AND kf_Stanowisko=@st", null, trans, 1500, Klucz()))
			{
				UtworzTabele(trans);
				return;
			}
			if (dt.Rows.Count == 0)
				return;
			// Only the first matching row is used.
			DataRow r = dt.Rows[0];
			// A nonzero int means true, matching the 1/0 written by WriteConfig.
			for (int k = 0; k < vBool.Length; k++) vBool[k] = Convert.ToInt32(r["kf_VBool" + (k + 1)]) != 0;
			// A NULL string column reads as "", since DBNull.ToString() returns an empty string.
			for (int k = 0; k < vStr.Length; k++) vStr[k] = r["kf_VStr" + (k + 1)].ToString();
			for (int k = 0; k < vInt.Length; k++) vInt[k] = Convert.ToInt32(r["kf_VInt" + (k + 1)]);
			for (int k = 0; k < vMoney.Length; k++) vMoney[k] = Convert.ToDecimal(r["kf_VMoney" + (k + 1)]);
			DefaultData = false;
		}

		/// <summary>
		/// Builds new parameter objects on each call, because a SqlParameter cannot belong to two
		/// parameter collections at once.
		/// </summary>
		private SqlParameter[] Klucz()
		{
			return new[] { new SqlParameter("@prg", program), new SqlParameter("@st", stanowisko) };
		}

		/// <summary>
		/// For example, Kolumny("kf_VInt", 3) yields kf_VInt1, kf_VInt2 and kf_VInt3.
		/// </summary>
		private static IEnumerable<string> Kolumny(string nazwa, int ile)
		{
			for (int k = 1; k <= ile; k++) yield return nazwa + k;
		}

		private void UtworzTabele(SqlTransaction trans)
		{
			List<string> kol = new List<string> { "kf_PrgId int NOT NULL", "kf_Stanowisko int NOT NULL" };
			foreach (string k in Kolumny("kf_VBool", 7)) kol.Add(k + " int NOT NULL");
			// Only the string columns allow NULL, so every other slot must always be supplied on
			// write.
			foreach (string k in Kolumny("kf_VStr", 5)) kol.Add(k + " varchar(1000) NULL");
			foreach (string k in Kolumny("kf_VInt", 10)) kol.Add(k + " int NOT NULL");
			foreach (string k in Kolumny("kf_VMoney", 4)) kol.Add(k + " decimal(19,4) NOT NULL");
			Wspolne_RALSAZA.sql_Exec(conn, true, "CREATE TABLE " + Tabela + " (" + string.Join(", ", kol) + ")", "Błąd tworzenia tabeli konfiguracji", trans, null, 1500);
		}

		/// <summary>Zapisuje konfigurację: aktualizuje wiersz programu i stanowiska albo go dodaje.</summary>
		public bool WriteConfig(SqlTransaction trans, SqlConnection polaczenie = null)
		{
			// An optional other connection can be given; the transaction must belong to whichever
			// connection is used.
			SqlConnection c = polaczenie ?? conn;
			List<string> kol = new List<string>();
			// Starts with @prg and @st, which both the UPDATE's WHERE clause and the INSERT's
			// VALUES clause use.
			List<SqlParameter> par = new List<SqlParameter>(Klucz());
			// Bools are written as 1/0 to fit the int columns.
			for (int k = 0; k < vBool.Length; k++) Dodaj(kol, par, "kf_VBool" + (k + 1), vBool[k] ? 1 : 0);
			// Null strings are written as "".
			for (int k = 0; k < vStr.Length; k++) Dodaj(kol, par, "kf_VStr" + (k + 1), vStr[k] ?? "");
			for (int k = 0; k < vInt.Length; k++) Dodaj(kol, par, "kf_VInt" + (k + 1), vInt[k]);
			for (int k = 0; k < vMoney.Length; k++) Dodaj(kol, par, "kf_VMoney" + (k + 1), vMoney[k]);
			try
			{
				// The SET list reads like "kf_VBool1=@kf_VBool1, ..."; the same command and
				// parameters are reused for the INSERT.
				using (SqlCommand cmd = new SqlCommand("UPDATE " + Tabela + " SET " + string.Join(", ", kol.ConvertAll(k => k + "=@" + k)) + " WHERE kf_PrgId=@prg AND kf_Stanowisko=@st", c, trans))
				{
					cmd.Parameters.AddRange(par.ToArray());
					// Zero affected rows means this program and workstation have no row yet.
					if (cmd.ExecuteNonQuery() == 0)
					{
						// The VALUES list becomes "@prg, @st, @kf_VBool1, @kf_VBool2, ...", with
						// the leading "@" plus the ", @" separator.
						cmd.CommandText = "INSERT INTO " + Tabela + " (kf_PrgId, kf_Stanowisko, " + string.Join(", ", kol) + ") VALUES (@prg, @st, @" + string.Join(", @", kol) + ")";
						cmd.ExecuteNonQuery();
					}
				}
				return true;
			}
			catch (Exception ex)
			{
				// Any exception from either statement is reported and turns into a false result.
				Wspolne_RALSAZA.blad("Błąd zapisu konfiguracji programu", ex, c);
				return false;
			}
		}

		/// <summary>
		/// Each parameter is named "@" plus its column name, which is the pattern both SQL texts
		/// depend on.
		/// </summary>
		private static void Dodaj(List<string> kol, List<SqlParameter> par, string nazwa, object wartosc)
		{
			kol.Add(nazwa);
			par.Add(new SqlParameter("@" + nazwa, wartosc));
		}
	}
}
