using System;
using System.Data;
using System.Data.SqlClient;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using Microsoft.VisualBasic;

namespace MelreDex_COM
{
	public partial class Wspolne_RALSAZA
	{
		/// <summary>Pełne uprawnienia programu (wersja licencjonowana i czas próbny).</summary>
		public const int PelneUprawnienia = 999;

		/// <summary>Numer licencji wersji demonstracyjnej.</summary>
		public const int LicencjaDemoNumer = 255;

		/// <summary>
		/// Porównuje NIP podmiotu bazy GT (adr__Ewid, adr_TypAdresu = 8) z podanym; liczą się tylko
		/// cyfry, więc "1111111111" i "111-11-11-111" są równe. Błąd odczytu daje false, a przy
		/// pokazBlad pokazuje komunikat.
		/// </summary>
		public static bool SprawdzNip(SqlConnection conn, string nip, bool pokazBlad, SqlTransaction trans)
		{
			string szukany = TylkoCyfry(nip);
			if (szukany.Length == 0)
				return false;
			DataTable dt = new DataTable();
			SqlParameter[] par = { new SqlParameter("@typ", SqlDbType.Int) { Value = 8 } };
			if (!sql_Select(conn, true, dt, "SELECT adr_NIP FROM dbo.adr__Ewid WHERE adr_TypAdresu = @typ", pokazBlad ? "Błąd odczytu NIP podmiotu" : null, trans, 30, par))
				return false;
			foreach (DataRow rw in dt.Rows)
			{
				if (rw["adr_NIP"] != DBNull.Value && TylkoCyfry(rw["adr_NIP"].ToString()) == szukany)
					return true;
			}
			return false;
		}

		/// <summary>
		/// Ustala uprawnienia programu. Wersja licencjonowana (demo = false):
		/// pełne uprawnienia, true. Demo przed demoData: komunikat wersji próbnej (pierwsze / kolejne
		/// uruchomienie, zapamiętane w rejestrze), lb_demo pokazuje DEMO, true. Demo po demoData:
		/// komunikat końca wersji próbnej i false (program kończy wywołujący).
		/// </summary>
		public static bool SprawdzWersjaDemoCzasowa(int programNumer, bool demo, ref bool wersjaDoPisania, ref int wersjaUprawnien, SqlConnection conn, string regProj, DateTime demoData, ref int licencjaNumer, Label lb_demo, string okNip, bool pokazBlad, string txtPierwszeUruchomienie, string txtKolejneUruchomienie, string txtKoniecDemo)
		{
			if (lb_demo != null)
			{
				lb_demo.Text = demo ? "DEMO" : "";
				lb_demo.Visible = demo;
			}
			if (!demo)
			{
				wersjaDoPisania = true;
				wersjaUprawnien = PelneUprawnienia;
				return true;
			}
			licencjaNumer = LicencjaDemoNumer;
			if (DateTime.Today > demoData.Date)
			{
				wersjaDoPisania = false;
				wersjaUprawnien = 0;
				Interaction.MsgBox(TekstDemo(txtKoniecDemo, regProj, demoData), MsgBoxStyle.Exclamation, regProj);
				return false;
			}
			bool pierwsze = true;
			try
			{
				RegistryConfiguration reg = new RegistryConfiguration(regProj, false);
				string klucz = "Demo" + programNumer.ToString() + "_PierwszeUruchomienie";
				pierwsze = reg.ReadRegConfigKey(klucz, "").Length == 0;
				if (pierwsze)
					reg.WriteRegConfigKey(klucz, DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"));
			}
			catch (Exception)
			{
				// Bez dostępu do rejestru każde uruchomienie pokazuje tekst pierwszego uruchomienia.
				pierwsze = true;
			}
			Interaction.MsgBox(TekstDemo(pierwsze ? txtPierwszeUruchomienie : txtKolejneUruchomienie, regProj, demoData), MsgBoxStyle.Information, regProj);
			wersjaDoPisania = true;
			wersjaUprawnien = PelneUprawnienia;
			return true;
		}

		/// <summary>Same cyfry tekstu (NIP bez kresek i spacji).</summary>
		private static string TylkoCyfry(string tekst)
		{
			StringBuilder sb = new StringBuilder();
			foreach (char c in tekst ?? "")
			{
				if (c >= '0' && c <= '9')
					sb.Append(c);
			}
			return sb.ToString();
		}

		/// <summary>
		/// Tekst komunikatu: &lt;cr&gt; to nowa linia, znaczniki &lt;c&gt; &lt;b&gt; &lt;d&gt; (i ich
		/// zamknięcia) są usuwane, &lt;RegProj&gt; i &lt;DemoData&gt; zastępowane wartościami.
		/// </summary>
		private static string TekstDemo(string tekst, string regProj, DateTime demoData)
		{
			string t = Regex.Replace(tekst ?? "", "<cr>", Environment.NewLine, RegexOptions.IgnoreCase);
			t = Regex.Replace(t, "</?[cbd]>", "", RegexOptions.IgnoreCase);
			t = Regex.Replace(t, "<RegProj>", (regProj ?? "").Replace("$", "$$"), RegexOptions.IgnoreCase);
			return Regex.Replace(t, "<DemoData>", demoData.ToString("dd.MM.yyyy"), RegexOptions.IgnoreCase);
		}
	}
}
