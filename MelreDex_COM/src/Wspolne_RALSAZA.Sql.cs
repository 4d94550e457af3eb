using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Globalization;
using System.Text;
using System.Windows.Forms;

namespace MelreDex_COM
{
	public partial class Wspolne_RALSAZA
	{
		/// <summary>Formaty tekstu daty zwracane przez dt2str.</summary>
		public enum Daty2StrEnum
		{
			/// <summary>Literał T-SQL samego dnia: CAST('yyyyMMdd' AS datetime)</summary>
			Dt2StrSQLCast,
			/// <summary>Literał T-SQL dnia z czasem: CAST('yyyy-MM-ddTHH:mm:ss' AS datetime)</summary>
			Dt2StrSQLCzasCast,
			/// <summary>Tekst dd.MM.yyyy HH:mm:ss</summary>
			DT2StrPolskaCzas
		}

		/// <summary>Rodzaje list pól własnych GT.</summary>
		public enum PolaWlasneTypEnum
		{
			StandardoweKontrahenci,
			StandardoweTowary,
			Tekst
		}

		/// <summary>Pozycja listy: pole własne, rodzaj eksportu lub plik wynikowy eksportu.</summary>
		public class PolaWlasne
		{
			public int IDPola;
			public string NazwaPola;
			public string PoleSQL;
			public int TypPola;
			public string SlownikSelect;
			public bool Aktywne;

			public PolaWlasne(int IDPola, string NazwaPola, string PoleSQL, int TypPola, string SlownikSelect, bool Aktywne)
			{
				this.IDPola = IDPola;
				this.NazwaPola = NazwaPola;
				this.PoleSQL = PoleSQL;
				this.TypPola = TypPola;
				this.SlownikSelect = SlownikSelect;
				this.Aktywne = Aktywne;
			}
		}

		/// <summary>Tekst komunikatu błędu: opis, treść wyjątku, numer błędu SQL i baza.</summary>
		public static string blad_opis(string opis, Exception ex, SqlConnection mycon, string db, bool powiadom_adm)
		{
			StringBuilder sb = new StringBuilder(opis);
			if (ex != null)
			{
				sb.Append(NewLine(2)).Append("Opis błędu: ").Append(ex.Message);
				if (ex is SqlException sqlEx)
					sb.Append(NewLine(1)).Append("Numer błędu SQL: ").Append(sqlEx.Number);
			}
			if (string.IsNullOrEmpty(db) && mycon != null)
				db = mycon.Database;
			if (!string.IsNullOrEmpty(db))
				sb.Append(NewLine(1)).Append("Baza danych: ").Append(db);
			if (powiadom_adm)
				sb.Append(NewLine(2)).Append("Przekaż tę informację administratorowi systemu.");
			return sb.ToString();
		}

		public static string NewLine(int n)
		{
			StringBuilder sb = new StringBuilder();
			for (int i = 0; i < n; i++)
				sb.Append(Environment.NewLine);
			return sb.ToString();
		}

		/// <summary>Pokazuje podpowiedź przy kontrolce na podaną liczbę sekund.</summary>
		public static void TipShowUni(Control c, ToolTip tt, string text, bool balloon, double seconds)
		{
			tt.IsBalloon = balloon;
			tt.Show(text, c, c.Width / 2, c.Height, (int)(seconds * 1000));
		}

		private static SqlCommand NowaKomenda(SqlConnection conn, string sql, SqlTransaction trans, int timeout, SqlParameter[] parameters)
		{
			SqlCommand cmd = new SqlCommand(sql, conn, trans);
			cmd.CommandTimeout = timeout;
			if (parameters != null)
				cmd.Parameters.AddRange(parameters);
			return cmd;
		}

		/// <summary>
		/// Zastępuje zawartość tabeli (wiersze i kolumny) wynikiem zapytania. Przy run = false nic nie
		/// wykonuje i zwraca false. Błąd pokazuje tylko, gdy podano errorText.
		/// </summary>
		public static bool sql_Select(SqlConnection conn, bool run, DataTable dt, string sql, string errorText = null, SqlTransaction trans = null, int timeout = 30, SqlParameter[] parameters = null)
		{
			if (!run)
				return false;
			try
			{
				dt.Clear();
				dt.Columns.Clear();
				using (SqlCommand cmd = NowaKomenda(conn, sql, trans, timeout, parameters))
				using (SqlDataAdapter da = new SqlDataAdapter(cmd))
				{
					da.Fill(dt);
					cmd.Parameters.Clear();
				}
				return true;
			}
			catch (Exception ex)
			{
				if (errorText != null)
					blad(errorText, ex, conn);
				return false;
			}
		}

		/// <summary>Wykonuje polecenie SQL; false przy błędzie lub run = false.</summary>
		public static bool sql_Exec(SqlConnection conn, bool run, string sql, string errorText = null, SqlTransaction trans = null, SqlParameter[] parameters = null, int timeout = 30)
		{
			return sql_Exec(conn, run, new string[] { sql }, errorText, trans, parameters, timeout);
		}

		/// <summary>Wykonuje kolejno polecenia SQL; przerywa na pierwszym błędzie.</summary>
		public static bool sql_Exec(SqlConnection conn, bool run, string[] sql, string errorText = null, SqlTransaction trans = null, SqlParameter[] parameters = null, int timeout = 30)
		{
			if (!run)
				return false;
			try
			{
				foreach (string s in sql)
				{
					using (SqlCommand cmd = NowaKomenda(conn, s, trans, timeout, parameters))
					{
						cmd.ExecuteNonQuery();
						cmd.Parameters.Clear();
					}
				}
				return true;
			}
			catch (Exception ex)
			{
				if (errorText != null)
					blad(errorText, ex, conn);
				return false;
			}
		}

		/// <summary>Odczytuje wartość kolumny z pierwszego wiersza wyniku; false gdy brak wiersza lub błąd.</summary>
		public static bool sql_Select_Value(SqlConnection conn, bool run, ref object value, string sql, string column, string errorText = null, SqlTransaction trans = null, int timeout = 30)
		{
			DataTable dt = new DataTable();
			if (!sql_Select(conn, run, dt, sql, errorText, trans, timeout) || dt.Rows.Count == 0)
				return false;
			value = dt.Rows[0][column];
			return true;
		}

		public static string dt2str(DateTime d, Daty2StrEnum format)
		{
			switch (format)
			{
				case Daty2StrEnum.Dt2StrSQLCast:
					return "CAST('" + d.ToString("yyyyMMdd", CultureInfo.InvariantCulture) + "' AS datetime)";
				case Daty2StrEnum.Dt2StrSQLCzasCast:
					return "CAST('" + d.ToString("yyyy-MM-ddTHH:mm:ss", CultureInfo.InvariantCulture) + "' AS datetime)";
				default:
					return d.ToString("dd.MM.yyyy HH:mm:ss", CultureInfo.InvariantCulture);
			}
		}

		public static string str2sql(string s)
		{
			return s.Replace("'", "''");
		}

		/// <summary>
		/// Pola własne tekstowe GT danego typu obiektu (-12 kontrahenci, -14 towary). PoleSQL to nazwa
		/// kolumny pw_dane. Gdy brakText nie jest pusty, lista zaczyna się od pozycji 0 o PoleSQL "''".
		/// </summary>
		public static List<PolaWlasne> ListaPolPolWlasnych(SqlConnection conn, PolaWlasneTypEnum rodzaj, PolaWlasneTypEnum typ, int typObiektu, string brakText, SqlTransaction trans)
		{
			List<PolaWlasne> lista = new List<PolaWlasne>();
			if (!string.IsNullOrEmpty(brakText))
				lista.Add(new PolaWlasne(0, brakText, "''", typObiektu, "", true));
			DataTable dt = new DataTable();
			if (sql_Select(conn, true, dt, "SELECT pwp_Id, pwp_Nazwa, pwp_Pole FROM dbo.pw_Pole WHERE pwp_TypObiektu=@typ AND pwp_Pole LIKE 'pwd_Tekst%' ORDER BY pwp_Nazwa",
				"Błąd odczytu pól własnych", trans, 1500, new[] { new SqlParameter("@typ", typObiektu) }))
			{
				foreach (DataRow r in dt.Rows)
					lista.Add(new PolaWlasne(Convert.ToInt32(r["pwp_Id"]), r["pwp_Nazwa"].ToString(), r["pwp_Pole"].ToString().Trim(), typObiektu, "", true));
			}
			return lista;
		}

		/// <summary>Wypełnia ComboBox listą pól i wybiera pozycję o podanym id.</summary>
		public static ComboBoxData WypelnijComboBoxPoleWlasne(ComboBox cmb, List<PolaWlasne> lista, int id)
		{
			ComboBoxData cd = new ComboBoxData(cmb);
			foreach (PolaWlasne p in lista)
				cd.Add(p.IDPola, p.NazwaPola);
			cd.SetSelectedID(id);
			return cd;
		}

		/// <summary>
		/// Rezerwuje w liczniku identyfikatorów GT (ins_ident) kolejne ile numerów dla tabeli i zwraca
		/// pierwszy z nich; -1 przy błędzie.
		/// </summary>
		public static int tbl_insIdent_max_id(SqlConnection conn, string tabela, int ile, SqlTransaction trans)
		{
			try
			{
				using (SqlCommand cmd = NowaKomenda(conn, "UPDATE dbo.ins_ident SET ido_wartosc=ido_wartosc+@ile WHERE ido_nazwa=@tabela", trans, 1500,
					new[] { new SqlParameter("@ile", ile), new SqlParameter("@tabela", tabela) }))
				{
					if (cmd.ExecuteNonQuery() != 1)
						return -1;
					cmd.CommandText = "SELECT ido_wartosc FROM dbo.ins_ident WHERE ido_nazwa=@tabela";
					return Convert.ToInt32(cmd.ExecuteScalar()) - ile + 1;
				}
			}
			catch (Exception ex)
			{
				blad("Błąd pobrania identyfikatora dla tabeli " + tabela, ex, conn);
				return -1;
			}
		}

		/// <summary>
		/// Otwiera połączenie z bazą wybraną w baza i odczytuje wersję GT oraz nazwę podmiotu.
		/// </summary>
		public static bool UstawSQL(StructBazaSQL_NonCOM baza, string programName, Form owner)
		{
			try
			{
				SqlConnectionStringBuilder csb = new SqlConnectionStringBuilder();
				csb.DataSource = baza.Serwer;
				csb.InitialCatalog = baza.Baza;
				csb.UserID = baza.Login;
				csb.Password = baza.Haslo;
				csb.ApplicationName = programName;
				baza.SqlConn = new SqlConnection(csb.ConnectionString);
				baza.SqlConn.Open();
				object wartosc = null;
				if (!sql_Select_Value(baza.SqlConn, true, ref wartosc, "SELECT MAX(wer_Wersja) AS wer_Wersja FROM dbo.sys_Wersja", "wer_Wersja", "Błąd odczytu wersji GT", null, 1500))
					return false;
				baza.GTWersja = wartosc == DBNull.Value ? 0 : Convert.ToInt32(wartosc);
				if (!sql_Select_Value(baza.SqlConn, true, ref wartosc, "SELECT adr_Nazwa FROM dbo.adr__Ewid WHERE adr_TypAdresu=8", "adr_Nazwa", "Błąd odczytu nazwy podmiotu", null, 1500))
					return false;
				baza.GTNazwaPodmiotu = wartosc.ToString().Trim();
				return true;
			}
			catch (Exception ex)
			{
				blad("Błąd połączenia z bazą danych " + baza.Baza + " na serwerze " + baza.Serwer, ex, null, baza.Baza);
				return false;
			}
		}
	}
}
