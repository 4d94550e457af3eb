/*
 * Tests the shared SQL helpers against the demo database: failing statements, the run flag,
 * transactions, the ins_ident counter, per-workstation configuration and custom field lists.
 * Message boxes are counted through Baza.ZamykajKomunikaty, so a test can assert whether an error
 * was shown.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using Xunit;

namespace MelreDex_COM.Tests
{
	public class WspolneTests
	{
		/// <summary>
		/// A failing statement with no error text must return false and show no message box.
		/// BladSqlZTekstemPokazujeKomunikat checks that adding a text makes one box appear.
		/// </summary>
		[Fact]
		public void BladSqlBezTekstuZwracaFalseBezKomunikatu()
		{
			using (SqlConnection c = Baza.Otworz())
			{
				bool sel = true, exec = true;
				int okna = Baza.ZamykajKomunikaty(() =>
				{
					sel = Wspolne_RALSAZA.sql_Select(c, true, new DataTable(), "SELECT x FROM dbo.brak_tabeli");
					exec = Wspolne_RALSAZA.sql_Exec(c, true, "UPDATE dbo.brak_tabeli SET x=1", null, null, null, 30);
				});
				Assert.False(sel);
				Assert.False(exec);
				Assert.Equal(0, okna);
			}
		}

		[Fact]
		public void BladSqlZTekstemPokazujeKomunikat()
		{
			using (SqlConnection c = Baza.Otworz())
				Assert.Equal(1, Baza.ZamykajKomunikaty(() => Wspolne_RALSAZA.sql_Exec(c, true, "UPDATE dbo.brak_tabeli SET x=1", "Błąd testowy", null, null, 30)));
		}

		[Fact]
		public void RunFalseNicNieWykonuje()
		{
			using (SqlConnection c = Baza.Otworz())
			{
				DataTable dt = new DataTable();
				Assert.False(Wspolne_RALSAZA.sql_Select(c, false, dt, "SELECT 1 AS x"));
				Assert.Equal(0, dt.Columns.Count);
				// The counter is read before and after the skipped UPDATE. Getting id + 1 next
				// proves that, with run set to false, the reset to 0 never ran.
				int id = Wspolne_RALSAZA.tbl_insIdent_max_id(c, "sl_Kategoria", 1, null);
				Assert.False(Wspolne_RALSAZA.sql_Exec(c, false, "UPDATE dbo.ins_ident SET ido_wartosc=0 WHERE ido_nazwa='sl_Kategoria'", null, null, null, 30));
				Assert.Equal(id + 1, Wspolne_RALSAZA.tbl_insIdent_max_id(c, "sl_Kategoria", 1, null));
			}
		}

		/// <summary>
		/// The row is inserted inside the transaction and then rolled back, so a select for its id
		/// must return no rows.
		/// </summary>
		[Fact]
		public void WycofanaTransakcjaNieZostawiaWiersza()
		{
			using (SqlConnection c = Baza.Otworz())
			{
				SqlTransaction tr = c.BeginTransaction();
				int id = Wspolne_RALSAZA.tbl_insIdent_max_id(c, "sl_Kategoria", 1, tr);
				Assert.True(Wspolne_RALSAZA.sql_Exec(c, true, new[] { "INSERT INTO dbo.sl_Kategoria (kat_Id,kat_Nazwa,kat_Typ,kat_Podtytul) VALUES (" + id + ",'Test',2,'')" }, "Błąd", tr, null, 30));
				tr.Rollback();
				DataTable dt = new DataTable();
				Assert.True(Wspolne_RALSAZA.sql_Select(c, true, dt, "SELECT kat_Id FROM dbo.sl_Kategoria WHERE kat_Id=" + id));
				Assert.Equal(0, dt.Rows.Count);
			}
		}

		[Fact]
		public void LicznikRezerwujeKolejneId()
		{
			using (SqlConnection c = Baza.Otworz())
			{
				// Reserving 3 ids moves the counter on by 3, so the second call returns the first
				// value plus 3. A name that is not in the counter gives -1.
				int pierwszy = Wspolne_RALSAZA.tbl_insIdent_max_id(c, "fl__Flagi", 3, null);
				Assert.True(pierwszy > 0);
				Assert.Equal(pierwszy + 3, Wspolne_RALSAZA.tbl_insIdent_max_id(c, "fl__Flagi", 3, null));
				Assert.Equal(-1, Wspolne_RALSAZA.tbl_insIdent_max_id(c, "brak_tabeli_w_liczniku", 1, null));
			}
		}

		[Fact]
		public void KonfiguracjaDomyslnaIOdczytZapisanej()
		{
			using (SqlConnection c = Baza.Otworz())
			{
				// A random workstation number makes the first read find no saved row, so
				// DefaultData is true. The second write checks that saving again replaces the
				// stored value (8 is read back, not -7).
				int stanowisko = new Random().Next(1000, 1000000);
				Konfiguracja_RALSAZA k = new Konfiguracja_RALSAZA(c, stanowisko, 47, null);
				Assert.True(k.DefaultData);
				k.VBool3 = true; k.VStr4 = "1;2"; k.VInt10 = -7; k.VMoney4 = 161.5m;
				Assert.True(k.WriteConfig(null));
				k.VInt10 = 8;
				Assert.True(k.WriteConfig(null));
				Konfiguracja_RALSAZA o = new Konfiguracja_RALSAZA(c, stanowisko, 47, null);
				Assert.False(o.DefaultData);
				Assert.True(o.VBool3);
				Assert.False(o.VBool1);
				Assert.Equal("1;2", o.VStr4);
				Assert.Equal(8, o.VInt10);
				Assert.Equal(161.5m, o.VMoney4);
			}
		}

		[Fact]
		public void ListaPolWlasnychZaczynaSieOdBraku()
		{
			using (SqlConnection c = Baza.Otworz())
			{
				// Entry 0 is the "none" item, with id 0 and SQL ''. The rest are pwd_TekstN
				// columns. Passing an empty "none" text drops entry 0, which gives a list one item
				// shorter.
				var lista = Wspolne_RALSAZA.ListaPolPolWlasnych(c, Wspolne_RALSAZA.PolaWlasneTypEnum.StandardoweKontrahenci, Wspolne_RALSAZA.PolaWlasneTypEnum.Tekst, -12, "Brak", null);
				Assert.Equal(0, lista[0].IDPola);
				Assert.Equal("''", lista[0].PoleSQL);
				Assert.True(lista.Count > 1);
				Assert.All(lista.GetRange(1, lista.Count - 1), p => Assert.Matches("^pwd_Tekst[0-9]+$", p.PoleSQL));
				Assert.Equal(lista.Count - 1, Wspolne_RALSAZA.ListaPolPolWlasnych(c, Wspolne_RALSAZA.PolaWlasneTypEnum.StandardoweKontrahenci, Wspolne_RALSAZA.PolaWlasneTypEnum.Tekst, -12, "", null).Count);
			}
		}
	}
}
