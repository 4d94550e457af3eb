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
		private readonly bool[] b = new bool[7];
		private readonly string[] s = new string[] { "", "", "", "", "" };
		private readonly int[] i = new int[10];
		private readonly decimal[] m = new decimal[4];

		public bool DefaultData = true;

		public bool VBool1 { get => b[0]; set => b[0] = value; }
		public bool VBool2 { get => b[1]; set => b[1] = value; }
		public bool VBool3 { get => b[2]; set => b[2] = value; }
		public bool VBool4 { get => b[3]; set => b[3] = value; }
		public bool VBool5 { get => b[4]; set => b[4] = value; }
		public bool VBool6 { get => b[5]; set => b[5] = value; }
		public bool VBool7 { get => b[6]; set => b[6] = value; }
		public string VStr1 { get => s[0]; set => s[0] = value; }
		public string VStr2 { get => s[1]; set => s[1] = value; }
		public string VStr3 { get => s[2]; set => s[2] = value; }
		public string VStr4 { get => s[3]; set => s[3] = value; }
		public string VStr5 { get => s[4]; set => s[4] = value; }
		public int VInt1 { get => i[0]; set => i[0] = value; }
		public int VInt2 { get => i[1]; set => i[1] = value; }
		public int VInt3 { get => i[2]; set => i[2] = value; }
		public int VInt4 { get => i[3]; set => i[3] = value; }
		public int VInt5 { get => i[4]; set => i[4] = value; }
		public int VInt6 { get => i[5]; set => i[5] = value; }
		public int VInt7 { get => i[6]; set => i[6] = value; }
		public int VInt8 { get => i[7]; set => i[7] = value; }
		public int VInt9 { get => i[8]; set => i[8] = value; }
		public int VInt10 { get => i[9]; set => i[9] = value; }
		public decimal VMoney1 { get => m[0]; set => m[0] = value; }
		public decimal VMoney2 { get => m[1]; set => m[1] = value; }
		public decimal VMoney3 { get => m[2]; set => m[2] = value; }
		public decimal VMoney4 { get => m[3]; set => m[3] = value; }

		public Konfiguracja_RALSAZA(SqlConnection conn, int stanowisko, int program, SqlTransaction trans)
		{
			this.conn = conn;
			this.stanowisko = stanowisko;
			this.program = program;
			DataTable dt = new DataTable();
			if (!Wspolne_RALSAZA.sql_Select(conn, true, dt, "SELECT * FROM " + Tabela + " WHERE kf_PrgId=@prg AND kf_Stanowisko=@st", null, trans, 1500, Klucz()))
			{
				UtworzTabele(trans);
				return;
			}
			if (dt.Rows.Count == 0)
				return;
			DataRow r = dt.Rows[0];
			for (int k = 0; k < b.Length; k++) b[k] = Convert.ToInt32(r["kf_VBool" + (k + 1)]) != 0;
			for (int k = 0; k < s.Length; k++) s[k] = r["kf_VStr" + (k + 1)].ToString();
			for (int k = 0; k < i.Length; k++) i[k] = Convert.ToInt32(r["kf_VInt" + (k + 1)]);
			for (int k = 0; k < m.Length; k++) m[k] = Convert.ToDecimal(r["kf_VMoney" + (k + 1)]);
			DefaultData = false;
		}

		private SqlParameter[] Klucz()
		{
			return new[] { new SqlParameter("@prg", program), new SqlParameter("@st", stanowisko) };
		}

		private static IEnumerable<string> Kolumny(string nazwa, int ile)
		{
			for (int k = 1; k <= ile; k++) yield return nazwa + k;
		}

		private void UtworzTabele(SqlTransaction trans)
		{
			List<string> kol = new List<string> { "kf_PrgId int NOT NULL", "kf_Stanowisko int NOT NULL" };
			foreach (string k in Kolumny("kf_VBool", 7)) kol.Add(k + " int NOT NULL");
			foreach (string k in Kolumny("kf_VStr", 5)) kol.Add(k + " varchar(1000) NULL");
			foreach (string k in Kolumny("kf_VInt", 10)) kol.Add(k + " int NOT NULL");
			foreach (string k in Kolumny("kf_VMoney", 4)) kol.Add(k + " decimal(19,4) NOT NULL");
			Wspolne_RALSAZA.sql_Exec(conn, true, "CREATE TABLE " + Tabela + " (" + string.Join(", ", kol) + ")", "Błąd tworzenia tabeli konfiguracji", trans, null, 1500);
		}

		/// <summary>Zapisuje konfigurację: aktualizuje wiersz programu i stanowiska albo go dodaje.</summary>
		public bool WriteConfig(SqlTransaction trans, SqlConnection polaczenie = null)
		{
			SqlConnection c = polaczenie ?? conn;
			List<string> kol = new List<string>();
			List<SqlParameter> par = new List<SqlParameter>(Klucz());
			for (int k = 0; k < b.Length; k++) Dodaj(kol, par, "kf_VBool" + (k + 1), b[k] ? 1 : 0);
			for (int k = 0; k < s.Length; k++) Dodaj(kol, par, "kf_VStr" + (k + 1), s[k] ?? "");
			for (int k = 0; k < i.Length; k++) Dodaj(kol, par, "kf_VInt" + (k + 1), i[k]);
			for (int k = 0; k < m.Length; k++) Dodaj(kol, par, "kf_VMoney" + (k + 1), m[k]);
			try
			{
				using (SqlCommand cmd = new SqlCommand("UPDATE " + Tabela + " SET " + string.Join(", ", kol.ConvertAll(k => k + "=@" + k)) + " WHERE kf_PrgId=@prg AND kf_Stanowisko=@st", c, trans))
				{
					cmd.Parameters.AddRange(par.ToArray());
					if (cmd.ExecuteNonQuery() == 0)
					{
						cmd.CommandText = "INSERT INTO " + Tabela + " (kf_PrgId, kf_Stanowisko, " + string.Join(", ", kol) + ") VALUES (@prg, @st, @" + string.Join(", @", kol) + ")";
						cmd.ExecuteNonQuery();
					}
				}
				return true;
			}
			catch (Exception ex)
			{
				Wspolne_RALSAZA.blad("Błąd zapisu konfiguracji programu", ex, c);
				return false;
			}
		}

		private static void Dodaj(List<string> kol, List<SqlParameter> par, string nazwa, object wartosc)
		{
			kol.Add(nazwa);
			par.Add(new SqlParameter("@" + nazwa, wartosc));
		}
	}
}
