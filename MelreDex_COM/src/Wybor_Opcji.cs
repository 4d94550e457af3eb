using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace MelreDex_COM
{
	/// <summary>
	/// Wybór wielu pozycji w oknie z listą do zaznaczania, otwieranym kliknięciem w LinkLabel. Opcja
	/// "dowolny" (id -1) oznacza wszystkie pozycje i wyklucza zaznaczenie pozostałych.
	/// </summary>
	public class Wybor_Opcji
	{
		/// <summary>Id opcji "dowolny".</summary>
		public const int IdDowolny = -1;
		/// <summary>Id wstawiane do pustej listy SQL, którego żaden wiersz nie ma.</summary>
		public const int IdNieistniejace = -100000;

		/// <summary>Pozycja do wyboru: id, pełny tekst (w oknie) i krótki tekst (na linku).</summary>
		public struct StrDaneOpcjiPozycje
		{
			public int Id;
			public string Tekst;
			public string TekstKrotki;
		}

		private LinkLabel lk;
		private string tytul = "";
		private readonly List<StrDaneOpcjiPozycje> pozycje = new List<StrDaneOpcjiPozycje>();
		private readonly HashSet<int> zaznaczone = new HashSet<int>();
		private bool dowolny;
		private bool dowolnyZaznaczony;
		private string dowolnyTekst = "";
		private bool wymaganyWybor;
		private ToolTip tt;
		private bool pelnyTekst;
		private string tekstWybierz = "";
		private LinkLabelLinkClickedEventHandler procedura;

		/// <summary>Tworzy pozycję listy wyboru.</summary>
		public static StrDaneOpcjiPozycje PozycjaOpcji(int id, string tekst, string tekstKrotki)
		{
			return new StrDaneOpcjiPozycje { Id = id, Tekst = tekst ?? "", TekstKrotki = tekstKrotki ?? "" };
		}

		/// <summary>
		/// Zamienia tekst z ZaznaczoneIdStrToSplit ("3;5") na listę do SQL IN (...) ("3, 5"); części, które
		/// nie są liczbami, pomija; pusta lista daje id, którego nie ma żaden wiersz.
		/// </summary>
		public static string Str2IdSQL(string zapisane)
		{
			return ListaSQL(Rozbij(zapisane));
		}

		/// <summary>
		/// Przygotowuje wybór z listy pozycji. dowolny: pierwsza opcja dowolnyText (id -1); wymaganyWybor:
		/// okno nie przyjmie pustego wyboru; tt (może być null): podpowiedź na linku z pełnymi tekstami;
		/// pelnyTekst: link pokazuje pełne teksty zamiast krótkich. Zaznaczenia są czyszczone.
		/// </summary>
		public bool Init(LinkLabel link, string tytul, List<StrDaneOpcjiPozycje> lista, bool dowolny, string dowolnyText, bool wymaganyWybor, ToolTip tt, bool pelnyTekst)
		{
			if (link == null || lista == null)
				return false;
			if (lk != null)
				lk.LinkClicked -= Link_LinkClicked;
			if (!ReferenceEquals(link, lk))
				tekstWybierz = link.Text;
			lk = link;
			this.tytul = tytul ?? "";
			this.dowolny = dowolny;
			dowolnyTekst = dowolnyText ?? "";
			this.wymaganyWybor = wymaganyWybor;
			this.tt = tt;
			this.pelnyTekst = pelnyTekst;
			pozycje.Clear();
			foreach (StrDaneOpcjiPozycje p in lista)
			{
				if (p.Id != IdDowolny && !pozycje.Exists(x => x.Id == p.Id))
					pozycje.Add(p);
			}
			zaznaczone.Clear();
			dowolnyZaznaczony = false;
			lk.LinkClicked += Link_LinkClicked;
			PokazWybor();
			return true;
		}

		/// <summary>Jak Init z listą; pozycje to wiersze tabeli (id z idCol, tekst i tekst krótki z textCol).</summary>
		public bool Init(LinkLabel link, string tytul, DataTable dt, string idCol, string textCol, bool dowolny, string dowolnyText, bool wymaganyWybor, ToolTip tt, bool pelnyTekst)
		{
			if (dt == null)
				return false;
			List<StrDaneOpcjiPozycje> lista = new List<StrDaneOpcjiPozycje>();
			foreach (DataRow w in dt.Rows)
			{
				if (w[idCol] == DBNull.Value)
					continue;
				string tekst = Convert.ToString(w[textCol]);
				lista.Add(PozycjaOpcji(Convert.ToInt32(w[idCol]), tekst, tekst));
			}
			return Init(link, tytul, lista, dowolny, dowolnyText, wymaganyWybor, tt, pelnyTekst);
		}

		/// <summary>
		/// Zaznacza (wartosc = true) lub odznacza pozycję. Zaznaczenie "dowolny" (-1) odznacza pozostałe,
		/// zaznaczenie innej pozycji odznacza "dowolny". False gdy takiej pozycji nie ma.
		/// </summary>
		public bool ZaznaczID(int id, bool wartosc)
		{
			if (id == IdDowolny)
			{
				if (!dowolny)
					return false;
				dowolnyZaznaczony = wartosc;
				if (wartosc)
					zaznaczone.Clear();
			}
			else
			{
				if (!pozycje.Exists(p => p.Id == id))
					return false;
				if (wartosc)
				{
					zaznaczone.Add(id);
					dowolnyZaznaczony = false;
				}
				else
					zaznaczone.Remove(id);
			}
			PokazWybor();
			return true;
		}

		/// <summary>
		/// Zaznacza dokładnie pozycje zapisane przez ZaznaczoneIdStrToSplit (pozostałe odznacza). False
		/// gdy któregoś zapisanego id nie ma już na liście.
		/// </summary>
		public bool ZaznaczID(string zapisane)
		{
			zaznaczone.Clear();
			dowolnyZaznaczony = false;
			bool wszystkie = true;
			foreach (int id in Rozbij(zapisane))
			{
				if (!ZaznaczID(id, true))
					wszystkie = false;
			}
			PokazWybor();
			return wszystkie;
		}

		/// <summary>Zaznaczone id w kolejności listy; {-1} gdy zaznaczono "dowolny".</summary>
		public int[] ZaznaczoneID
		{
			get
			{
				if (dowolnyZaznaczony)
					return new[] { IdDowolny };
				return pozycje.Where(p => zaznaczone.Contains(p.Id)).Select(p => p.Id).ToArray();
			}
		}

		/// <summary>Id wszystkich pozycji (bez "dowolny").</summary>
		public int[] WszystkieID
		{
			get { return pozycje.Select(p => p.Id).ToArray(); }
		}

		/// <summary>True gdy zaznaczono "dowolny".</summary>
		public bool IsDowolneChecked
		{
			get { return dowolnyZaznaczony; }
		}

		/// <summary>Id wszystkich pozycji jako lista do SQL IN (...); nigdy pusta.</summary>
		public string WszystkieIdSQLStr
		{
			get { return ListaSQL(WszystkieID); }
		}

		/// <summary>Zaznaczone id jako lista do SQL IN (...) ("dowolny": wszystkie); nigdy pusta.</summary>
		public string ZaznaczoneIdSQLStr
		{
			get { return dowolnyZaznaczony ? WszystkieIdSQLStr : ListaSQL(ZaznaczoneID); }
		}

		/// <summary>Zaznaczone id rozdzielone średnikami, do zapisu i do ZaznaczID(string) lub Str2IdSQL.</summary>
		public string ZaznaczoneIdStrToSplit
		{
			get { return string.Join(";", ZaznaczoneID); }
		}

		/// <summary>
		/// Procedura uruchamiana jako procedura(null, null), gdy użytkownik zmieni zaznaczenia i zatwierdzi
		/// okno; zastępuje poprzednią, null ją usuwa.
		/// </summary>
		public void DodajUruchomienieProceduryPoKliknieciu(LinkLabelLinkClickedEventHandler procedura)
		{
			this.procedura = procedura;
		}

		private static int[] Rozbij(string zapisane)
		{
			List<int> ids = new List<int>();
			if (string.IsNullOrEmpty(zapisane))
				return ids.ToArray();
			foreach (string s in zapisane.Split(new[] { ';', ',' }, StringSplitOptions.RemoveEmptyEntries))
			{
				if (int.TryParse(s.Trim(), out int id) && !ids.Contains(id))
					ids.Add(id);
			}
			return ids.ToArray();
		}

		private static string ListaSQL(int[] ids)
		{
			return ids.Length == 0 ? IdNieistniejace.ToString() : string.Join(", ", ids);
		}

		private void PokazWybor()
		{
			if (lk == null)
				return;
			List<StrDaneOpcjiPozycje> wybrane = pozycje.Where(p => zaznaczone.Contains(p.Id)).ToList();
			string tekst;
			if (dowolnyZaznaczony)
				tekst = dowolnyTekst;
			else if (wybrane.Count == 0)
				tekst = tekstWybierz;
			else
				tekst = string.Join(", ", wybrane.Select(p => pelnyTekst || p.TekstKrotki.Length == 0 ? p.Tekst : p.TekstKrotki));
			lk.Text = tekst.Replace("&", "&&");
			if (tt != null)
				tt.SetToolTip(lk, dowolnyZaznaczony ? dowolnyTekst : string.Join(Environment.NewLine, wybrane.Select(p => p.Tekst)));
		}

		private void Link_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
		{
			int[] przed = ZaznaczoneID;
			using (OknoOpcji okno = new OknoOpcji(this))
			{
				if (okno.ShowDialog(lk.FindForm()) != DialogResult.OK)
					return;
				zaznaczone.Clear();
				dowolnyZaznaczony = false;
				foreach (int id in okno.Zaznaczone())
					ZaznaczID(id, true);
				PokazWybor();
			}
			if (procedura != null && !przed.SequenceEqual(ZaznaczoneID))
				procedura(null, null);
		}

		/// <summary>Okno z listą do zaznaczania oraz przyciskami OK i Anuluj.</summary>
		private class OknoOpcji : Form
		{
			private readonly Wybor_Opcji wybor;
			private readonly CheckedListBox lista = new CheckedListBox();
			private readonly List<int> ids = new List<int>();
			private bool ustawianie;

			public OknoOpcji(Wybor_Opcji wybor)
			{
				this.wybor = wybor;
				Text = wybor.tytul;
				FormBorderStyle = FormBorderStyle.SizableToolWindow;
				StartPosition = FormStartPosition.CenterParent;
				ShowInTaskbar = false;
				ClientSize = new Size(420, 360);

				Button ok = new Button { Text = "OK", DialogResult = DialogResult.None, Size = new Size(90, 26) };
				Button anuluj = new Button { Text = "Anuluj", DialogResult = DialogResult.Cancel, Size = new Size(90, 26) };
				ok.Location = new Point(ClientSize.Width - 196, ClientSize.Height - 34);
				anuluj.Location = new Point(ClientSize.Width - 100, ClientSize.Height - 34);
				ok.Anchor = anuluj.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
				ok.Click += Ok_Click;
				AcceptButton = ok;
				CancelButton = anuluj;

				lista.CheckOnClick = true;
				lista.IntegralHeight = false;
				lista.Location = new Point(6, 6);
				lista.Size = new Size(ClientSize.Width - 12, ClientSize.Height - 48);
				lista.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
				if (wybor.dowolny)
				{
					ids.Add(IdDowolny);
					lista.Items.Add(wybor.dowolnyTekst, wybor.dowolnyZaznaczony);
				}
				foreach (StrDaneOpcjiPozycje p in wybor.pozycje)
				{
					ids.Add(p.Id);
					lista.Items.Add(p.Tekst, wybor.zaznaczone.Contains(p.Id));
				}
				lista.ItemCheck += Lista_ItemCheck;
				Controls.Add(lista);
				Controls.Add(ok);
				Controls.Add(anuluj);
			}

			/// <summary>Id zaznaczonych pozycji listy.</summary>
			public List<int> Zaznaczone()
			{
				List<int> wynik = new List<int>();
				foreach (int i in lista.CheckedIndices)
					wynik.Add(ids[i]);
				return wynik;
			}

			/// <summary>"dowolny" i pozostałe pozycje wykluczają się.</summary>
			private void Lista_ItemCheck(object sender, ItemCheckEventArgs e)
			{
				if (ustawianie || e.NewValue != CheckState.Checked)
					return;
				ustawianie = true;
				try
				{
					bool dowolnyKlikniety = ids[e.Index] == IdDowolny;
					for (int i = 0; i < ids.Count; i++)
					{
						if (i != e.Index && (dowolnyKlikniety || ids[i] == IdDowolny))
							lista.SetItemChecked(i, false);
					}
				}
				finally
				{
					ustawianie = false;
				}
			}

			private void Ok_Click(object sender, EventArgs e)
			{
				if (wybor.wymaganyWybor && lista.CheckedIndices.Count == 0)
				{
					Wspolne_RALSAZA.info("Zaznacz co najmniej jedną pozycję.");
					return;
				}
				DialogResult = DialogResult.OK;
			}
		}
	}
}
