using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Drawing;
using System.Windows.Forms;

namespace MelreDex_COM
{
	/// <summary>
	/// Wybór jednej pozycji z menu (ContextMenuStrip) otwieranego kliknięciem w LinkLabel; tekst
	/// linku pokazuje wybraną pozycję. Pozycja "(dowolny)" ma id -1, "(brak)" id 0.
	/// </summary>
	public class ComboMenuBox
	{
		/// <summary>Id pozycji "(dowolny)".</summary>
		public const int IdDowolny = -1;
		/// <summary>Id pozycji "(brak)".</summary>
		public const int IdBrak = 0;
		/// <summary>WybraneId, gdy nic nie wybrano.</summary>
		public const int IdBrakWyboru = -2;

		private class Pozycja
		{
			public int Id;
			public string Tekst;
			public ToolStripMenuItem Menu;
		}

		private LinkLabel lk;
		private ContextMenuStrip menu;
		private readonly List<Pozycja> pozycje = new List<Pozycja>();
		private Pozycja wybrana;
		private bool sortuj;
		private string tekstWybierz = "";
		private LinkLabelLinkClickedEventHandler procedura;
		private bool proceduraTrwa;

		/// <summary>
		/// Przygotowuje menu na linku: usuwa wcześniejsze pozycje i wybór, dodaje "(dowolny)" i
		/// "(brak)" gdy są włączone. sortuj: pozycje danych ułożone alfabetycznie. False gdy brak linku.
		/// </summary>
		public bool Init(LinkLabel link, bool dowolny, string dowolnyText, bool brak, string brakText, bool sortuj = false)
		{
			if (link == null)
				return false;
			if (lk != null)
				lk.LinkClicked -= Link_LinkClicked;
			if (menu != null)
				menu.Dispose();
			// Przy ponownym Init na tym samym linku jego tekst to już wybrana pozycja, nie zachęta.
			if (!ReferenceEquals(link, lk))
				tekstWybierz = link.Text;
			lk = link;
			this.sortuj = sortuj;
			menu = new ContextMenuStrip();
			pozycje.Clear();
			wybrana = null;
			if (dowolny)
				DodajPozycje(dowolnyText, IdDowolny, null, "");
			if (brak)
				DodajPozycje(brakText, IdBrak, null, "");
			lk.LinkClicked += Link_LinkClicked;
			PokazWybor();
			return true;
		}

		/// <summary>Dodaje pozycję; wybierz = true od razu ją wybiera. False gdy id już jest w menu.</summary>
		public bool Dodaj(string tekst, int id, bool wybierz, Image obraz, string opis = "")
		{
			Pozycja p = DodajPozycje(tekst, id, obraz, opis);
			if (p == null)
				return false;
			if (wybierz)
				Wybierz(p, false);
			return true;
		}

		/// <summary>
		/// Dodaje wiersze tabeli (id z idCol, tekst z textCol, podpowiedź z kolumny opisCol gdy podana) i
		/// wybiera pozycję o id idWybierz (-1 to "(dowolny)"); id spoza menu niczego nie wybiera.
		/// </summary>
		public bool Dodaj(DataTable dt, string idCol, string textCol, int idWybierz, string opisCol)
		{
			if (dt == null || lk == null)
				return false;
			foreach (DataRow w in dt.Rows)
			{
				if (w[idCol] == DBNull.Value)
					continue;
				string opis = string.IsNullOrEmpty(opisCol) ? "" : Convert.ToString(w[opisCol]);
				if (DodajPozycje(Convert.ToString(w[textCol]), Convert.ToInt32(w[idCol]), null, opis) == null)
					return false;
			}
			Pozycja p = Znajdz(idWybierz);
			if (p != null)
				Wybierz(p, false);
			return true;
		}

		/// <summary>Jak Dodaj z tabelą, ale wiersze czyta zapytaniem sql (Wspolne_RALSAZA.sql_Select).</summary>
		public bool Dodaj(SqlConnection conn, string sql, string idCol, string textCol, int idWybierz, SqlTransaction trans, string opisCol)
		{
			DataTable dt = new DataTable();
			if (!Wspolne_RALSAZA.sql_Select(conn, true, dt, sql, "Błąd odczytu pozycji listy wyboru", trans))
				return false;
			return Dodaj(dt, idCol, textCol, idWybierz, opisCol);
		}

		/// <summary>Id wybranej pozycji: -1 "(dowolny)", 0 "(brak)", -2 gdy nic nie wybrano.</summary>
		public int WybraneId
		{
			get { return wybrana == null ? IdBrakWyboru : wybrana.Id; }
		}

		/// <summary>True gdy wybrano "(dowolny)".</summary>
		public bool WybranaOpcjaDowolny
		{
			get { return wybrana != null && wybrana.Id == IdDowolny; }
		}

		/// <summary>True gdy wybrano "(brak)".</summary>
		public bool WybranaOpcjaBrak
		{
			get { return wybrana != null && wybrana.Id == IdBrak; }
		}

		/// <summary>True dopóki nic nie wybrano.</summary>
		public bool CzekaNaWybor
		{
			get { return wybrana == null; }
		}

		/// <summary>Wybiera pozycję o podanym id; False gdy takiej nie ma.</summary>
		public bool WybierzOpcjeID(int id)
		{
			Pozycja p = Znajdz(id);
			if (p == null)
				return false;
			Wybierz(p, true);
			return true;
		}

		/// <summary>Wybiera "(dowolny)"; False gdy menu jej nie ma.</summary>
		public bool WybierzDowolny()
		{
			return WybierzOpcjeID(IdDowolny);
		}

		/// <summary>Usuwa pozycje danych i wybór; "(dowolny)" i "(brak)" zostają. Procedura nie jest uruchamiana.</summary>
		public void Czysc()
		{
			for (int i = pozycje.Count - 1; i >= 0; i--)
			{
				Pozycja p = pozycje[i];
				if (p.Id == IdDowolny || p.Id == IdBrak)
					continue;
				menu.Items.Remove(p.Menu);
				p.Menu.Dispose();
				pozycje.RemoveAt(i);
			}
			wybrana = null;
			PokazWybor();
		}

		/// <summary>
		/// Procedura uruchamiana jako procedura(null, null) po zmianie wyboru przez użytkownika oraz przez
		/// WybierzOpcjeID/WybierzDowolny; zastępuje poprzednią, null ją usuwa.
		/// </summary>
		public void DodajUruchomienieProceduryPoZmianieWyboru(LinkLabelLinkClickedEventHandler procedura)
		{
			this.procedura = procedura;
		}

		private Pozycja Znajdz(int id)
		{
			return pozycje.Find(p => p.Id == id);
		}

		private Pozycja DodajPozycje(string tekst, int id, Image obraz, string opis)
		{
			if (menu == null || Znajdz(id) != null)
				return null;
			Pozycja p = new Pozycja { Id = id, Tekst = tekst ?? "" };
			p.Menu = new ToolStripMenuItem(p.Tekst.Replace("&", "&&"), obraz);
			p.Menu.Tag = p;
			if (!string.IsNullOrEmpty(opis))
				p.Menu.ToolTipText = opis;
			p.Menu.Click += Pozycja_Click;
			int miejsce = pozycje.Count;
			if (sortuj && id != IdDowolny && id != IdBrak)
			{
				while (miejsce > 0 && pozycje[miejsce - 1].Id != IdDowolny && pozycje[miejsce - 1].Id != IdBrak
					&& string.Compare(pozycje[miejsce - 1].Tekst, p.Tekst, StringComparison.CurrentCultureIgnoreCase) > 0)
					miejsce--;
			}
			pozycje.Insert(miejsce, p);
			menu.Items.Insert(miejsce, p.Menu);
			return p;
		}

		/// <summary>Ustawia wybór; procedura rusza tylko gdy wybór się zmienił i nie trwa już jej wywołanie.</summary>
		private void Wybierz(Pozycja p, bool uruchomProcedure)
		{
			bool zmiana = !ReferenceEquals(p, wybrana);
			wybrana = p;
			PokazWybor();
			if (zmiana && uruchomProcedure && procedura != null && !proceduraTrwa)
			{
				proceduraTrwa = true;
				try
				{
					procedura(null, null);
				}
				finally
				{
					proceduraTrwa = false;
				}
			}
		}

		private void PokazWybor()
		{
			foreach (Pozycja p in pozycje)
				p.Menu.Checked = ReferenceEquals(p, wybrana);
			if (lk != null)
				lk.Text = wybrana == null ? tekstWybierz : wybrana.Tekst.Replace("&", "&&");
		}

		private void Link_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
		{
			if (menu.Items.Count > 0)
				menu.Show(lk, new Point(0, lk.Height));
		}

		private void Pozycja_Click(object sender, EventArgs e)
		{
			Wybierz((Pozycja)((ToolStripMenuItem)sender).Tag, true);
		}
	}
}
