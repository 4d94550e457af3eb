/*
 * Tests the filter controls on LinkLabels that are never placed on a form, so only state and
 * return values are checked. ComboMenuBox is a single choice whose "any" option is -1 and "none"
 * option is 0. Wybor_Opcji is a multi-choice whose selection is turned into SQL IN lists.
 * GT_WyborDaty sets date bounds for a period.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;
using MelreDex_COM;
using Xunit;

namespace MelreDex_COM.Tests
{
	public class FiltryTests
	{
		/// <summary>
		/// Builds a menu with "any" and "none" turned on and one item, id 5, with nothing chosen
		/// yet. Dodaj_TrzeciArgumentWybieraPozycje checks that start state through CzekaNaWybor.
		/// </summary>
		private static ComboMenuBox NoweMenu()
		{
			ComboMenuBox m = new ComboMenuBox();
			Assert.True(m.Init(new LinkLabel { Text = "Wybierz" }, true, "(dowolna)", true, "(brak)", false));
			Assert.True(m.Dodaj("Pilne", 5, false, null, ""));
			return m;
		}

		[Theory]
		[InlineData(-1, true, false)]
		[InlineData(0, false, true)]
		[InlineData(5, false, false)]
		public void WybierzOpcjeID_UstawiaDowolnyBrakLubPozycje(int id, bool dowolny, bool brak)
		{
			ComboMenuBox m = NoweMenu();
			Assert.True(m.WybierzOpcjeID(id));
			Assert.Equal(id, m.WybraneId);
			Assert.Equal(dowolny, m.WybranaOpcjaDowolny);
			Assert.Equal(brak, m.WybranaOpcjaBrak);
		}

		[Fact]
		public void WybierzOpcjeID_BrakujaceId_ZwracaFalseIZostawiaWybor()
		{
			ComboMenuBox m = NoweMenu();
			m.WybierzOpcjeID(5);
			Assert.False(m.WybierzOpcjeID(77));
			Assert.Equal(5, m.WybraneId);
		}

		[Fact]
		public void Dodaj_TrzeciArgumentWybieraPozycje()
		{
			ComboMenuBox m = NoweMenu();
			Assert.True(m.CzekaNaWybor);
			m.Dodaj("Druga", 6, true, null);
			Assert.False(m.CzekaNaWybor);
			Assert.Equal(6, m.WybraneId);
		}

		/// <summary>
		/// Cases: -1 picks "any" and 7 picks the table row. -2 is expected to leave nothing chosen,
		/// and 99 matches no row, so it also ends at -2.
		/// </summary>
		[Theory]
		[InlineData(-1, -1)]
		[InlineData(7, 7)]
		[InlineData(-2, -2)]
		[InlineData(99, -2)]
		public void DodajTabele_IdWybieraPozycjeAlboNic(int idWybierz, int oczekiwane)
		{
			DataTable dt = new DataTable();
			dt.Columns.Add("kat_id", typeof(int));
			dt.Columns.Add("kat_Nazwa", typeof(string));
			dt.Rows.Add(7, "Hurt");
			ComboMenuBox m = new ComboMenuBox();
			m.Init(new LinkLabel(), true, "(dowolna)", true, "(brak)", false);
			Assert.True(m.Dodaj(dt, "kat_id", "kat_Nazwa", idWybierz, ""));
			Assert.Equal(oczekiwane, m.WybraneId);
		}

		[Fact]
		public void Czysc_ZostawiaDowolnyIBrak_UsuwaPozycjeIWybor()
		{
			ComboMenuBox m = NoweMenu();
			m.WybierzOpcjeID(5);
			m.Czysc();
			Assert.True(m.CzekaNaWybor);
			Assert.False(m.WybierzOpcjeID(5));
			Assert.True(m.WybierzDowolny());
		}

		[Fact]
		public void Procedura_RuszaPoZmianieWyboru_BezRekurencji()
		{
			// The handler changes the choice to 1 itself, yet it must run only once, so a change
			// made inside the handler does not fire it again. After null is registered, it is not
			// called any more.
			ComboMenuBox m = NoweMenu();
			m.Dodaj("Inna", 1, false, null, "");
			int wywolania = 0;
			m.DodajUruchomienieProceduryPoZmianieWyboru((s, e) => { wywolania++; m.WybierzOpcjeID(1); });
			m.WybierzOpcjeID(5);
			Assert.Equal(1, wywolania);
			Assert.Equal(1, m.WybraneId);
			m.DodajUruchomienieProceduryPoZmianieWyboru(null);
			m.WybierzOpcjeID(5);
			Assert.Equal(1, wywolania);
		}

		/// <summary>
		/// Choosing "any" after an item replaces the selection with {-1}, while the SQL list
		/// expands to every item id instead of -1.
		/// </summary>
		[Fact]
		public void ZaznaczDowolny_DajeMinusJedenIWszystkieIdWSQL()
		{
			Wybor_Opcji o = new Wybor_Opcji();
			List<Wybor_Opcji.StrDaneOpcjiPozycje> lista = new List<Wybor_Opcji.StrDaneOpcjiPozycje>
			{
				Wybor_Opcji.PozycjaOpcji(131072, "FS - Faktura", "FS"),
				Wybor_Opcji.PozycjaOpcji(393216, "PA - Paragon", "PA")
			};
			Assert.True(o.Init(new LinkLabel(), "Wybierz", lista, true, "dowolny", false, null, false));
			o.ZaznaczID(131072, true);
			Assert.True(o.ZaznaczID(-1, true));
			Assert.Equal(new[] { -1 }, o.ZaznaczoneID);
			Assert.True(o.IsDowolneChecked);
			Assert.Equal("131072, 393216", o.ZaznaczoneIdSQLStr);
		}

		/// <summary>
		/// An empty saved string becomes -100000, an id that no row has, so "IN (...)" stays valid
		/// SQL and matches nothing.
		/// </summary>
		[Theory]
		[InlineData("", "-100000")]
		[InlineData("3;5", "3, 5")]
		public void Str2IdSQL_DajePoprawnaListeIN(string zapisane, string oczekiwane)
		{
			Assert.Equal(oczekiwane, Wybor_Opcji.Str2IdSQL(zapisane));
		}

		/// <summary>
		/// Ostatnie30Dni spans 30 days counting today, hence AddDays(-29). Nieokreslony is expected
		/// to use fixed, far-apart bounds.
		/// </summary>
		public static IEnumerable<object[]> Okresy()
		{
			yield return new object[] { enumWyborDatyOkresy.Ostatnie30Dni, DateTime.Today.AddDays(-29), DateTime.Today };
			yield return new object[] { enumWyborDatyOkresy.Nieokreslony, new DateTime(1900, 1, 1), new DateTime(2100, 12, 31) };
		}

		[Theory]
		[MemberData(nameof(Okresy))]
		public void Okres_DataOdDataDo(enumWyborDatyOkresy okres, DateTime od, DateTime @do)
		{
			GT_WyborDaty d = new GT_WyborDaty();
			Assert.True(d.Init(new LinkLabel(), enumWyborDatyOkresy.BiezacyMiesiac));
			d.ZmienOkresWyswietlany(okres, DateTime.MinValue, DateTime.MinValue, true);
			Assert.Equal(od, d.DataOd);
			Assert.Equal(@do, d.DataDo);
		}
	}
}
