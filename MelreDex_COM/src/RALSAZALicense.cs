using System;
using System.Data;
using System.Data.SqlClient;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using Microsoft.VisualBasic;

namespace MelreDex_COM
{
	/// <summary>Licencja programu: podmiot bazy GT, na który program pracuje, i pozycja "Licencja" w menu Pomoc.</summary>
	public class RALSAZALicense
	{
		/// <summary>Numer programu.</summary>
		public readonly int ProgramNumer;
		/// <summary>Minimalna wersja uprawnień wymagana przez program.</summary>
		public readonly int MinWersjaUprawnien;
		/// <summary>Numer licencji (-1: nieznany).</summary>
		public readonly int LicencjaNumer;
		private string nazwa;
		private string nazwaPelna;
		private string nip;
		private bool wczytana;

		/// <summary>
		/// Licencja programu; nazwa i nip mogą być null (zostaną odczytane z bazy przez ReadLicenseDB).
		/// </summary>
		public RALSAZALicense(int programNumer, int minWersjaUprawnien, string nazwa, string nip, int licencjaNumer)
		{
			ProgramNumer = programNumer;
			MinWersjaUprawnien = minWersjaUprawnien;
			this.nazwa = nazwa ?? "";
			nazwaPelna = "";
			this.nip = nip ?? "";
			LicencjaNumer = licencjaNumer;
		}

		/// <summary>
		/// Odczytuje z bazy GT podmiot licencji (adr__Ewid, adr_TypAdresu = 8). baza: nazwa bazy GT
		/// (pusta: baza połączenia). Błąd pokazuje, gdy nie cicho; pokazLicencje pokazuje po odczycie
		/// okno licencji.
		/// </summary>
		public bool ReadLicenseDB(SqlConnection conn, bool cicho, string baza, bool pokazLicencje)
		{
			baza = (baza ?? "").Trim();
			if (!Regex.IsMatch(baza, "^[A-Za-z0-9_]*$"))
			{
				if (!cicho)
					Wspolne_RALSAZA.blad("Nieprawidłowa nazwa bazy danych: " + baza);
				return false;
			}
			string tabela = (baza.Length == 0 ? "" : baza + ".") + "dbo.adr__Ewid";
			DataTable dt = new DataTable();
			SqlParameter[] par = { new SqlParameter("@typ", SqlDbType.Int) { Value = 8 } };
			if (!Wspolne_RALSAZA.sql_Select(conn, true, dt, "SELECT adr_Id, adr_Nazwa, adr_NazwaPelna, adr_NIP FROM " + tabela + " WHERE adr_TypAdresu = @typ ORDER BY adr_Id", cicho ? null : "Błąd odczytu licencji programu", null, 30, par))
				return false;
			if (dt.Rows.Count == 0)
			{
				if (!cicho)
					Wspolne_RALSAZA.blad("Brak danych podmiotu w bazie GT. Nie można odczytać licencji programu.", null, conn, baza);
				return false;
			}
			DataRow rw = dt.Rows[0];
			nazwa = Tekst(rw["adr_Nazwa"]);
			nazwaPelna = Tekst(rw["adr_NazwaPelna"]);
			nip = Tekst(rw["adr_NIP"]);
			wczytana = true;
			if (pokazLicencje)
				PokazLicencje();
			return true;
		}

		/// <summary>Dodaje do menu Pomoc pozycję "Licencja" pokazującą podmiot licencji.</summary>
		public void SetUpMenu(ToolStripMenuItem pomoc)
		{
			if (pomoc == null)
				return;
			ToolStripMenuItem mnu = new ToolStripMenuItem("Licencja");
			mnu.Name = "LicencjaToolStripMenuItem";
			mnu.Click += (s, e) => PokazLicencje();
			pomoc.DropDownItems.Add(mnu);
		}

		/// <summary>Opis licencji: podmiot i NIP albo informacja, że licencji jeszcze nie odczytano.</summary>
		public string OpisLicencji()
		{
			if (!wczytana && nazwa.Length == 0)
				return "Nie odczytano jeszcze licencji (program nie jest połączony z bazą GT).";
			string opis = "Licencja dla: " + nazwa;
			if (nazwaPelna.Length > 0 && nazwaPelna != nazwa)
				opis += Wspolne_RALSAZA.NewLine(1) + nazwaPelna;
			return opis + Wspolne_RALSAZA.NewLine(1) + "NIP: " + nip;
		}

		private void PokazLicencje()
		{
			Interaction.MsgBox(OpisLicencji(), MsgBoxStyle.Information, "Licencja programu");
		}

		private static string Tekst(object o)
		{
			return o == null || o == DBNull.Value ? "" : o.ToString().Trim();
		}
	}
}
