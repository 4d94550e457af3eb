/*
 * Period picker attached to a LinkLabel. Its state is only the period kind plus two user-picked
 * dates. DataOd and DataDo are recomputed from DateTime.Today on every read by the static Zakres,
 * so relative periods move with the current day. Init builds the menu, hooks the link click and
 * sets a default without calling the procedure. A menu click goes through Pozycja_Click, which
 * opens the OknoDaty dialog first for Dzien, Miesiac and Zakres. It then calls Ustaw, which
 * updates the link text through PokazWybor. The callback runs only when the kind or the computed
 * range actually changed, and never while it is already running.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace MelreDex_COM
{
	/// <summary>
	/// Rodzaje okresu wyboru dat. Wartości są zapisywane jako liczby (rejestr), więc są stałe. Dzien,
	/// Miesiac i Zakres wymagają dat wskazanych przez użytkownika.
	/// </summary>
	public enum enumWyborDatyOkresy
	{
		/// <summary>
		/// Has no menu item; Zakres maps it to DataMin..DataMax, and the link shows the default
		/// name.
		/// </summary>
		BrakWyboru = 0,
		Dzisiaj = 1,
		Wczoraj = 2,
		BiezacyTydzien = 3,
		PoprzedniTydzien = 4,
		Ostatnie7Dni = 5,
		Ostatnie30Dni = 6,
		BiezacyMiesiac = 7,
		Dzien = 8,
		Miesiac = 9,
		Zakres = 10,
		PoprzedniMiesiac = 11,
		BiezacyRok = 12,
		PoprzedniRok = 13,
		/// <summary>
		/// Gives the full DataMin..DataMax range.
		/// </summary>
		Nieokreslony = 14
	}

	/// <summary>
	/// Wybór okresu z menu otwieranego kliknięciem w LinkLabel; tekst linku pokazuje okres i jego daty.
	/// DataOd i DataDo to dni (bez czasu) z obu końców włącznie, do użycia w SQL BETWEEN.
	/// </summary>
	public class GT_WyborDaty
	{
		/// <summary>Początek okresu nieokreślonego.</summary>
		public static readonly DateTime DataMin = new DateTime(1900, 1, 1);
		/// <summary>Koniec okresu nieokreślonego.</summary>
		public static readonly DateTime DataMax = new DateTime(2100, 12, 31);

		private LinkLabel lk;
		private ContextMenuStrip menu;
		/// <summary>
		/// Stays BrakWyboru until Init sets the default.
		/// </summary>
		private enumWyborDatyOkresy rodzaj = enumWyborDatyOkresy.BrakWyboru;
		/// <summary>
		/// The two picked dates are used only for Dzien, Miesiac and Zakres; the other kinds ignore
		/// them.
		/// </summary>
		private DateTime wybranaOd = DateTime.Today;
		private DateTime wybranaDo = DateTime.Today;
		private LinkLabelLinkClickedEventHandler procedura;
		/// <summary>
		/// Set while the procedure runs, so a period change made from inside it does not call it
		/// again.
		/// </summary>
		private bool proceduraTrwa;

		/// <summary>Przygotowuje menu okresów na linku i ustawia okres domyślny (bez uruchamiania procedury).</summary>
		public bool Init(LinkLabel link, enumWyborDatyOkresy domyslny)
		{
			if (link == null)
				return false;
			// On a repeated Init, the old handler is unhooked and the old menu disposed, so a
			// click opens only the new menu.
			if (lk != null)
				lk.LinkClicked -= Link_LinkClicked;
			if (menu != null)
				menu.Dispose();
			lk = link;
			menu = new ContextMenuStrip();
			// null to separator.
			enumWyborDatyOkresy?[] kolejnosc =
			{
				enumWyborDatyOkresy.Dzisiaj, enumWyborDatyOkresy.Wczoraj, enumWyborDatyOkresy.BiezacyTydzien,
				enumWyborDatyOkresy.PoprzedniTydzien, enumWyborDatyOkresy.Ostatnie7Dni, enumWyborDatyOkresy.Ostatnie30Dni,
				enumWyborDatyOkresy.BiezacyMiesiac, enumWyborDatyOkresy.PoprzedniMiesiac, enumWyborDatyOkresy.BiezacyRok,
				enumWyborDatyOkresy.PoprzedniRok, null, enumWyborDatyOkresy.Dzien, enumWyborDatyOkresy.Miesiac,
				enumWyborDatyOkresy.Zakres, null, enumWyborDatyOkresy.Nieokreslony
			};
			// Null entries become separators that group fixed periods, user-dated periods and
			// Nieokreslony.
			foreach (enumWyborDatyOkresy? o in kolejnosc)
			{
				if (o == null)
				{
					menu.Items.Add(new ToolStripSeparator());
					continue;
				}
				// The "..." suffix marks items that open the date dialog.
				ToolStripMenuItem m = new ToolStripMenuItem(NazwaOkresu(o.Value) + (WymagaDat(o.Value) ? "..." : ""));
				// The Tag holds the enum value, which Pozycja_Click and Link_LinkClicked read
				// back.
				m.Tag = o.Value;
				m.Click += Pozycja_Click;
				menu.Items.Add(m);
			}
			lk.LinkClicked += Link_LinkClicked;
			// Today is passed as the dates, so a default of Dzien means today, Miesiac the current
			// month and Zakres today..today.
			Ustaw(domyslny, DateTime.Today, DateTime.Today, false);
			return true;
		}

		/// <summary>Wybrany rodzaj okresu.</summary>
		public enumWyborDatyOkresy WybranyRodzajOkresu
		{
			get { return rodzaj; }
		}

		/// <summary>Pierwszy dzień okresu (bez czasu).</summary>
		public DateTime DataOd
		{
			get
			{
				// Recomputed on every read, so for example Wczoraj gives a different day after
				// midnight.
				Zakres(rodzaj, DateTime.Today, wybranaOd, wybranaDo, out DateTime od, out DateTime _);
				return od;
			}
		}

		/// <summary>Ostatni dzień okresu, włącznie (bez czasu).</summary>
		public DateTime DataDo
		{
			get
			{
				Zakres(rodzaj, DateTime.Today, wybranaOd, wybranaDo, out DateTime _, out DateTime @do);
				return @do;
			}
		}

		/// <summary>
		/// Ustawia okres i pokazuje go na linku. od i do są brane tylko dla Dzien, Miesiac i Zakres
		/// (DateTime.MinValue: dzisiaj). bezProcedury = true: procedura zmiany nie jest uruchamiana.
		/// </summary>
		public void ZmienOkresWyswietlany(enumWyborDatyOkresy okres, DateTime od, DateTime @do, bool bezProcedury)
		{
			// A value outside the enum, such as a stored number cast to it, becomes Nieokreslony.
			if (!Enum.IsDefined(typeof(enumWyborDatyOkresy), okres))
				okres = enumWyborDatyOkresy.Nieokreslony;
			// DateTime.MinValue stands for today.
			Ustaw(okres, od == DateTime.MinValue ? DateTime.Today : od, @do == DateTime.MinValue ? DateTime.Today : @do, !bezProcedury);
		}

		/// <summary>
		/// Procedura uruchamiana jako procedura(null, null) po zmianie okresu; zastępuje poprzednią, null ją
		/// usuwa.
		/// </summary>
		public void DodajUruchomienieProceduryPoZmianieDaty(LinkLabelLinkClickedEventHandler procedura)
		{
			this.procedura = procedura;
		}

		/// <summary>Daty okresu dla dnia dzis; od i do to daty wskazane dla Dzien, Miesiac i Zakres.</summary>
		internal static void Zakres(enumWyborDatyOkresy okres, DateTime dzis, DateTime od, DateTime @do, out DateTime dataOd, out DateTime dataDo)
		{
			// Drops the time part so that every result is a plain date.
			dzis = dzis.Date;
			// DayOfWeek runs from Sunday=0 to Saturday=6, and (n+6)%7 counts days since Monday.
			// Wednesday (3) gives 2, so Monday is two days back; Sunday (0) gives 6, so weeks run
			// Monday to Sunday.
			DateTime poniedzialek = dzis.AddDays(-(((int)dzis.DayOfWeek + 6) % 7));
			DateTime pierwszyDzienMiesiaca = new DateTime(dzis.Year, dzis.Month, 1);
			switch (okres)
			{
				case enumWyborDatyOkresy.Dzisiaj:
					dataOd = dzis; dataDo = dzis; break;
				case enumWyborDatyOkresy.Wczoraj:
					dataOd = dzis.AddDays(-1); dataDo = dataOd; break;
				case enumWyborDatyOkresy.BiezacyTydzien:
					dataOd = poniedzialek; dataDo = poniedzialek.AddDays(6); break;
				case enumWyborDatyOkresy.PoprzedniTydzien:
					dataOd = poniedzialek.AddDays(-7); dataDo = poniedzialek.AddDays(-1); break;
				case enumWyborDatyOkresy.Ostatnie7Dni:
					// Today plus the 6 days before it makes 7 days inclusive.
					dataOd = dzis.AddDays(-6); dataDo = dzis; break;
				case enumWyborDatyOkresy.Ostatnie30Dni:
					// 29 days back makes 30 days including today.
					dataOd = dzis.AddDays(-29); dataDo = dzis; break;
				case enumWyborDatyOkresy.BiezacyMiesiac:
					// The first of the next month minus one day gives the last day for 28-, 29-,
					// 30- and 31-day months alike.
					dataOd = pierwszyDzienMiesiaca; dataDo = dataOd.AddMonths(1).AddDays(-1); break;
				case enumWyborDatyOkresy.PoprzedniMiesiac:
					// In January, AddMonths(-1) gives December of the previous year, and the end
					// is the day before the current month's first day.
					dataOd = pierwszyDzienMiesiaca.AddMonths(-1); dataDo = pierwszyDzienMiesiaca.AddDays(-1); break;
				case enumWyborDatyOkresy.BiezacyRok:
					dataOd = new DateTime(dzis.Year, 1, 1); dataDo = new DateTime(dzis.Year, 12, 31); break;
				case enumWyborDatyOkresy.PoprzedniRok:
					dataOd = new DateTime(dzis.Year - 1, 1, 1); dataDo = new DateTime(dzis.Year - 1, 12, 31); break;
				case enumWyborDatyOkresy.Dzien:
					dataOd = od.Date; dataDo = od.Date; break;
				case enumWyborDatyOkresy.Miesiac:
					// Only the year and month of od are used; its day is ignored.
					dataOd = new DateTime(od.Year, od.Month, 1); dataDo = dataOd.AddMonths(1).AddDays(-1); break;
				case enumWyborDatyOkresy.Zakres:
					// Reversed input is swapped, so od later than do still gives an ascending
					// range.
					dataOd = od.Date <= @do.Date ? od.Date : @do.Date;
					dataDo = od.Date <= @do.Date ? @do.Date : od.Date;
					break;
				default:
					// Covers BrakWyboru, Nieokreslony and any undefined value.
					dataOd = DataMin; dataDo = DataMax; break;
			}
		}

		/// <summary>
		/// Only these kinds take dates from the user; every other kind is computed from today.
		/// </summary>
		private static bool WymagaDat(enumWyborDatyOkresy o)
		{
			return o == enumWyborDatyOkresy.Dzien || o == enumWyborDatyOkresy.Miesiac || o == enumWyborDatyOkresy.Zakres;
		}

		private static string NazwaOkresu(enumWyborDatyOkresy o)
		{
			switch (o)
			{
				case enumWyborDatyOkresy.Dzisiaj: return "Dzisiaj";
				case enumWyborDatyOkresy.Wczoraj: return "Wczoraj";
				case enumWyborDatyOkresy.BiezacyTydzien: return "Bieżący tydzień";
				case enumWyborDatyOkresy.PoprzedniTydzien: return "Poprzedni tydzień";
				case enumWyborDatyOkresy.Ostatnie7Dni: return "Ostatnie 7 dni";
				case enumWyborDatyOkresy.Ostatnie30Dni: return "Ostatnie 30 dni";
				case enumWyborDatyOkresy.BiezacyMiesiac: return "Bieżący miesiąc";
				case enumWyborDatyOkresy.PoprzedniMiesiac: return "Poprzedni miesiąc";
				case enumWyborDatyOkresy.BiezacyRok: return "Bieżący rok";
				case enumWyborDatyOkresy.PoprzedniRok: return "Poprzedni rok";
				case enumWyborDatyOkresy.Dzien: return "Dzień";
				case enumWyborDatyOkresy.Miesiac: return "Miesiąc";
				case enumWyborDatyOkresy.Zakres: return "Zakres dat";
				case enumWyborDatyOkresy.Nieokreslony: return "Nieokreślony";
				// BrakWyboru and undefined values show the prompt text.
				default: return "Wybierz okres";
			}
		}

		/// <summary>Ustawia okres; procedura rusza tylko przy zmianie dat lub rodzaju i nie w trakcie jej wywołania.</summary>
		private void Ustaw(enumWyborDatyOkresy okres, DateTime od, DateTime @do, bool uruchomProcedure)
		{
			// The old range is taken through the getters before the fields change, so it reflects
			// the old kind and dates.
			DateTime staraOd = DataOd, staraDo = DataDo;
			enumWyborDatyOkresy staryRodzaj = rodzaj;
			rodzaj = okres;
			wybranaOd = od.Date;
			wybranaDo = @do.Date;
			PokazWybor();
			// Compares the effective range rather than the raw dates. Re-picking a month with a
			// different day in the same month gives the same range, so the procedure is not
			// called. Re-clicking a relative period that is already selected is also not a change.
			bool zmiana = staryRodzaj != rodzaj || staraOd != DataOd || staraDo != DataDo;
			if (zmiana && uruchomProcedure && procedura != null && !proceduraTrwa)
			{
				proceduraTrwa = true;
				// The finally block clears the flag even if the procedure throws; otherwise no
				// later change would ever call it.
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
			// Before Init there is no link to update.
			if (lk == null)
				return;
			DateTime od = DataOd, @do = DataDo;
			switch (rodzaj)
			{
				case enumWyborDatyOkresy.Nieokreslony:
				case enumWyborDatyOkresy.BrakWyboru:
					lk.Text = NazwaOkresu(rodzaj);
					break;
				case enumWyborDatyOkresy.Dzien:
					lk.Text = "Dzień " + od.ToString("dd.MM.yyyy");
					break;
				case enumWyborDatyOkresy.Miesiac:
					lk.Text = "Miesiąc " + od.ToString("MM.yyyy");
					break;
				case enumWyborDatyOkresy.Zakres:
					lk.Text = od.ToString("dd.MM.yyyy") + " - " + @do.ToString("dd.MM.yyyy");
					break;
				default:
					// Relative periods show their name followed by the computed dates in
					// parentheses.
					lk.Text = NazwaOkresu(rodzaj) + " (" + od.ToString("dd.MM.yyyy") + " - " + @do.ToString("dd.MM.yyyy") + ")";
					break;
			}
		}

		private void Link_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
		{
			// Check marks are refreshed each time the menu opens, because ZmienOkresWyswietlany
			// can change the kind without the menu.
			foreach (ToolStripItem m in menu.Items)
			{
				if (m is ToolStripMenuItem mi)
					mi.Checked = (enumWyborDatyOkresy)mi.Tag == rodzaj;
			}
			// Opens at the bottom-left corner of the link.
			menu.Show(lk, new Point(0, lk.Height));
		}

		private void Pozycja_Click(object sender, EventArgs e)
		{
			enumWyborDatyOkresy okres = (enumWyborDatyOkresy)((ToolStripMenuItem)sender).Tag;
			if (!WymagaDat(okres))
			{
				Ustaw(okres, DateTime.Today, DateTime.Today, true);
				return;
			}
			// Prefills the dialog with the current range if the current kind is user-dated;
			// otherwise both dates are today.
			DateTime od = WymagaDat(rodzaj) ? DataOd : DateTime.Today;
			DateTime @do = WymagaDat(rodzaj) ? DataDo : DateTime.Today;
			using (OknoDaty okno = new OknoDaty(okres, NazwaOkresu(okres), od, @do))
			{
				// The dialog is owned by the link's form; Cancel leaves the selection unchanged.
				if (okno.ShowDialog(lk.FindForm()) == DialogResult.OK)
					Ustaw(okres, okno.Od, okno.Do, true);
			}
		}

		/// <summary>Okno wskazania dnia, miesiąca lub zakresu dat.</summary>
		private class OknoDaty : Form
		{
			private readonly DateTimePicker dtOd = new DateTimePicker();
			private readonly DateTimePicker dtDo = new DateTimePicker();

			public OknoDaty(enumWyborDatyOkresy okres, string tytul, DateTime od, DateTime @do)
			{
				Text = tytul;
				FormBorderStyle = FormBorderStyle.FixedToolWindow;
				StartPosition = FormStartPosition.CenterParent;
				ShowInTaskbar = false;
				bool zakres = okres == enumWyborDatyOkresy.Zakres;
				// The Zakres layout is taller to fit the second picker.
				ClientSize = new Size(260, zakres ? 118 : 84);

				Label lbOd = new Label { Text = zakres ? "Od:" : (okres == enumWyborDatyOkresy.Miesiac ? "Miesiąc:" : "Dzień:"), Location = new Point(8, 14), AutoSize = true };
				dtOd.Location = new Point(70, 10);
				dtOd.Width = 180;
				dtOd.Value = od;
				if (okres == enumWyborDatyOkresy.Miesiac)
				{
					dtOd.Format = DateTimePickerFormat.Custom;
					dtOd.CustomFormat = "MMMM yyyy";
					// The up-down style lets the user spin month and year instead of opening a
					// calendar.
					dtOd.ShowUpDown = true;
				}
				else
					dtOd.Format = DateTimePickerFormat.Short;
				Controls.Add(lbOd);
				Controls.Add(dtOd);
				if (zakres)
				{
					Label lbDo = new Label { Text = "Do:", Location = new Point(8, 48), AutoSize = true };
					dtDo.Location = new Point(70, 44);
					dtDo.Width = 180;
					dtDo.Format = DateTimePickerFormat.Short;
					dtDo.Value = @do;
					Controls.Add(lbDo);
					Controls.Add(dtDo);
				}
				else
					dtDo.Value = od;

				Button ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Size = new Size(80, 26) };
				Button anuluj = new Button { Text = "Anuluj", DialogResult = DialogResult.Cancel, Size = new Size(80, 26) };
				// Button positions are derived from the ClientSize set above, so that line must
				// come first.
				ok.Location = new Point(ClientSize.Width - 172, ClientSize.Height - 34);
				anuluj.Location = new Point(ClientSize.Width - 88, ClientSize.Height - 34);
				AcceptButton = ok;
				CancelButton = anuluj;
				Controls.Add(ok);
				Controls.Add(anuluj);
			}

			/// <summary>Wskazana data (dla Zakres: początek).</summary>
			public DateTime Od
			{
				// Strips the time part that the picker may carry.
				get { return dtOd.Value.Date; }
			}

			/// <summary>Koniec zakresu (dla Dzien i Miesiac równy Od).</summary>
			public DateTime Do
			{
				// dtDo is added to Controls only for Zakres, so a null Parent means it is hidden
				// and Do equals Od.
				get { return dtDo.Parent == null ? dtOd.Value.Date : dtDo.Value.Date; }
			}
		}
	}
}
