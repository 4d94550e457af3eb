/*
 * Tests the licence checks against the demo database, so that database must be reachable through
 * Baza.Otworz.
 */
using System;
using System.Data.SqlClient;
using System.Windows.Forms;
using Xunit;

namespace MelreDex_COM.Tests
{
	/// <summary>Sprawdzenie licencji na bazie GT_DEMO (NIP podmiotu 111-11-11-111).</summary>
	public class LicencjaTests
	{
		/// <summary>
		/// A digits-only number equal to the entity's number passes even without separators, and a
		/// different number fails.
		/// </summary>
		[Theory]
		[InlineData("1111111111", true)]
		[InlineData("222-22-22-222", false)]
		public void SprawdzNipPorownujeSameCyfry(string nip, bool oczekiwany)
		{
			using (SqlConnection c = Baza.Otworz())
				Assert.Equal(oczekiwany, Wspolne_RALSAZA.SprawdzNip(c, nip, false, null));
		}

		[Fact]
		public void DemoPoTerminieOdmawia()
		{
			// The flags start at values the call must overwrite. An expired demo must show one
			// message, clear write access, lower the permissions, set the label to DEMO and the
			// licence to 255.
			bool doPisania = true, wynik = true;
			int uprawnienia = 999, licencja = 0;
			Label lb = new Label();
			int okna;
			using (SqlConnection c = Baza.Otworz())
				okna = Baza.ZamykajKomunikaty(() => wynik = Wspolne_RALSAZA.SprawdzWersjaDemoCzasowa(47, true, ref doPisania, ref uprawnienia, c, "MelreDex_Testy", new DateTime(2014, 7, 31), ref licencja, lb, "111-11-11-111", false, "<c>pierwsze<cr><DemoData>", "<c>kolejne", "<c><b>Minął czas testowy.</b><cr><RegProj>"));
			Assert.False(wynik);
			Assert.Equal(1, okna);
			Assert.False(doPisania);
			Assert.True(uprawnienia < 999);
			Assert.Equal("DEMO", lb.Text);
			Assert.Equal(255, licencja);
		}
	}
}
