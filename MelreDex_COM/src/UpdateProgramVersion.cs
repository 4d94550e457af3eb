/*
 * Checks a remote XML version file for a newer build, downloads the program file beside the
 * current one as .new and swaps it in. Init stores the settings, adds the menu item and publishes
 * the object in Biezaca. SetUpPictureNewVersion runs UpdateInfoVersion on a background thread and
 * shows the picture on the UI thread. Both the picture click and the menu item lead to
 * ZaproponujAktualizacje, which calls DownloadUpdateFiles and then UpdateMainProgram.
 * UpdateInfoVersion must succeed before the others can use NewProgramVersion and plik.
 */
using System;
using System.Configuration;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Net;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using System.Xml;
using Microsoft.VisualBasic;

namespace MelreDex_COM
{
	/// <summary>
	/// Aktualizacja programu z pliku wersji (XML: &lt;Wersja&gt; numer jak 162, &lt;Plik&gt; nazwa pliku
	/// programu obok pliku wersji). Adres pliku wersji zastępuje
	/// wpis appSettings "UpdateUrl" w pliku .exe.config programu.
	/// </summary>
	public class UpdateProgramVersion
	{
		/// <summary>Obiekt ostatnio zainicjowany przez Init (dla okna O programie).</summary>
		internal static UpdateProgramVersion Biezaca;

		/// <summary>Numer wersji z pliku wersji (np. "162"); pusty, dopóki pliku nie odczytano.</summary>
		public string NewProgramVersion { get; private set; } = "";

		/// <summary>
		/// Guards NewProgramVersion and plik, which the background check writes while the UI thread
		/// may read them.
		/// </summary>
		private readonly object blokada = new object();
		private string url;
		private string programName;
		private int wersjaProgramuInt;
		/// <summary>
		/// Holds seconds, and callers multiply by 1000 for milliseconds. Init keeps this default of
		/// 10 unless it is given a positive value.
		/// </summary>
		private int timeoutSek = 10;
		private string system = "";
		private ToolStripProgressBar pg;
		private PictureBox pic;
		private ToolStripStatusLabel status;
		/// <summary>
		/// Holds the program file name from the version file's Plik element. It stays null until
		/// UpdateInfoVersion succeeds, and DownloadUpdateFiles and UpdateMainProgram build their
		/// paths from it.
		/// </summary>
		private string plik;

		public UpdateProgramVersion(string url, string programName, int wersjaProgramuInt)
		{
			this.url = url ?? "";
			this.programName = programName ?? "";
			this.wersjaProgramuInt = wersjaProgramuInt;
		}

		/// <summary>Nazwa programu.</summary>
		internal string NazwaProgramu => programName;
		/// <summary>Numer wersji działającego programu (np. 161).</summary>
		internal int WersjaProgramuInt => wersjaProgramuInt;
		/// <summary>Licencja programu przekazana do Init.</summary>
		internal RALSAZALicense Licencja { get; private set; }

		/// <summary>
		/// Ustawia adres pliku wersji, czas oczekiwania (sekundy), kontrolki postępu i obrazka nowej
		/// wersji. menuAktualizacji dodaje do menu Pomoc pozycję sprawdzenia aktualizacji.
		/// </summary>
		public void Init(string url, string programName, int timeoutSek, bool menuAktualizacji, ToolStripMenuItem pomoc, ToolStripProgressBar pg, PictureBox pic_NowaWersja, ToolStripStatusLabel status, int wersjaUprawnien, int wersjaProgramuInt, string system, RALSAZALicense lic)
		{
			this.url = url ?? "";
			this.programName = programName ?? "";
			if (timeoutSek > 0)
				this.timeoutSek = timeoutSek;
			this.pg = pg;
			pic = pic_NowaWersja;
			this.status = status;
			this.wersjaProgramuInt = wersjaProgramuInt;
			this.system = system ?? "";
			Licencja = lic;
			// The last object passed through Init replaces any earlier one.
			Biezaca = this;
			if (menuAktualizacji && pomoc != null)
			{
				ToolStripMenuItem mnu = new ToolStripMenuItem("Sprawdź aktualizację programu");
				mnu.Name = "AktualizacjaToolStripMenuItem";
				mnu.Click += mnu_Aktualizacja_Click;
				pomoc.DropDownItems.Add(mnu);
			}
		}

		/// <summary>
		/// Sprawdza w tle, czy jest nowa wersja; jeśli tak, pokazuje pic_NowaWersja (z podpowiedzią
		/// tt, null: nowa) i po kliknięciu proponuje pobranie. Błędy sieci są pomijane.
		/// </summary>
		public void SetUpPictureNewVersion(ToolTip tt)
		{
			if (pic == null)
				return;
			pic.Visible = false;
			ToolTip podpowiedz = tt ?? new ToolTip();
			// Captured on the calling thread, because inside the worker thread Current is not the
			// UI context. Posting through it runs PokazObrazek where the controls live.
			SynchronizationContext kontekst = SynchronizationContext.Current;
			Thread watek = new Thread(() =>
			{
				try
				{
					if (!UpdateInfoVersion() || !NowaWersjaDostepna())
						return;
					// Without a context, BeginInvoke is used only when the control has a window
					// handle; otherwise the picture stays hidden.
					if (kontekst != null)
						kontekst.Post(_ => PokazObrazek(podpowiedz), null);
					else if (pic.IsHandleCreated)
						pic.BeginInvoke(new Action(() => PokazObrazek(podpowiedz)));
				}
				catch (Exception ex)
				{
					// Sprawdzenie wersji w tle nigdy nie przerywa pracy programu.
					Trace.WriteLine("Sprawdzenie wersji programu: " + ex.Message);
				}
			});
			// As a background thread, a slow check cannot keep the process alive after the forms
			// close.
			watek.IsBackground = true;
			watek.Name = "SprawdzenieWersji";
			watek.Start();
		}

		/// <summary>Odczytuje plik wersji (synchronicznie). False, gdy niedostępny lub błędny.</summary>
		public bool UpdateInfoVersion()
		{
			try
			{
				XmlDocument xml = new XmlDocument();
				// With no resolver, the loader does not fetch external resources such as DTDs that
				// the document references.
				xml.XmlResolver = null;
				using (WebClientCzas wc = new WebClientCzas(timeoutSek * 1000))
				using (MemoryStream ms = new MemoryStream(wc.DownloadData(AdresPlikuWersji())))
					xml.Load(ms);
				XmlElement root = xml.DocumentElement;
				int wersja;
				// NumberStyles.None accepts digits only, so "162" parses while "-1", "1.62" or "
				// 162" with inner spaces rejects the whole file.
				if (root == null || root["Wersja"] == null || !int.TryParse(root["Wersja"].InnerText.Trim(), NumberStyles.None, CultureInfo.InvariantCulture, out wersja))
					return false;
				string nazwa = root["Plik"] == null ? "" : root["Plik"].InnerText.Trim();
				// A rejected name makes the whole file count as unreadable and leaves the previous
				// values untouched.
				if (!PoprawnaNazwaPliku(nazwa))
					return false;
				// Both values change together, so a reader never sees a new version paired with an
				// old file name.
				lock (blokada)
				{
					NewProgramVersion = wersja.ToString(CultureInfo.InvariantCulture);
					plik = nazwa;
				}
				return true;
			}
			catch (Exception)
			{
				return false;
			}
		}

		/// <summary>
		/// Pobiera plik programu (adres pusty: plik z pliku wersji) do katalogu (pusty: katalog
		/// programu) jako &lt;nazwa&gt;.new. False przy błędzie.
		/// </summary>
		public bool DownloadUpdateFiles(string adres, string katalog, ToolStripProgressBar pg)
		{
			string cel = null;
			// Saved here so that finally can restore the status text on every exit.
			string statusTekst = status?.Text;
			try
			{
				string nazwa;
				if (string.IsNullOrEmpty(adres))
				{
					// Reuses a file name already read, and otherwise reads the version file first.
					if (plik == null && !UpdateInfoVersion())
						return false;
					nazwa = plik;
					// The name resolves relative to the version file's address, so it points into
					// the same folder. Escaping keeps a name with spaces or '#' as a single path
					// segment.
					adres = new Uri(new Uri(AdresPlikuWersji()), Uri.EscapeDataString(nazwa)).AbsoluteUri;
				}
				else
					nazwa = Path.GetFileName(new Uri(adres).LocalPath);
				if (!PoprawnaNazwaPliku(nazwa))
					return false;
				// The download never overwrites the program itself. UpdateMainProgram later looks
				// for this same path plus ".new".
				cel = Path.Combine(string.IsNullOrEmpty(katalog) ? KatalogProgramu() : katalog, nazwa + ".new");
				if (status != null)
					status.Text = "Pobieranie nowej wersji programu...";
				WebRequest req = WebRequest.Create(adres);
				req.Timeout = timeoutSek * 1000;
				long pobrano = 0;
				using (WebResponse resp = req.GetResponse())
				using (Stream src = resp.GetResponseStream())
				using (FileStream dst = new FileStream(cel, FileMode.Create, FileAccess.Write))
				{
					// The length is -1 when the server sends none. In that case the bar stays at 0
					// and the completeness check is skipped.
					long dlugosc = resp.ContentLength;
					byte[] bufor = new byte[65536];
					int n;
					if (pg != null)
					{
						pg.Maximum = 100;
						pg.Value = 0;
						pg.Visible = true;
					}
					while ((n = src.Read(bufor, 0, bufor.Length)) > 0)
					{
						dst.Write(bufor, 0, n);
						pobrano += n;
						if (pg != null && dlugosc > 0)
						{
							// For example, 250,000 of 1,000,000 bytes gives 25. Math.Min caps the
							// value at 100 if the server sends more than announced.
							pg.Value = (int)Math.Min(100, pobrano * 100 / dlugosc);
							// On the click path this loop blocks the UI thread, so the strip is
							// repainted by hand.
							pg.GetCurrentParent()?.Refresh();
						}
					}
					if (dlugosc > 0 && pobrano != dlugosc)
						throw new IOException("Pobrano niepełny plik.");
				}
				// This is thrown after the streams are closed, so the catch can delete the empty
				// file.
				if (pobrano == 0)
					throw new IOException("Pobrano pusty plik.");
				return true;
			}
			catch (Exception ex)
			{
				Trace.WriteLine("Błąd pobrania nowej wersji programu: " + ex.Message);
				// The path is still null when the failure happens before it is built; UsunPlik
				// ignores null.
				UsunPlik(cel);
				return false;
			}
			finally
			{
				if (pg != null)
					pg.Visible = false;
				if (status != null)
					status.Text = statusTekst;
			}
		}

		/// <summary>
		/// Podmienia program: plik (pusty: program z pliku wersji w katalogu programu) zmienia nazwę na
		/// .old, a pobrany .new zajmuje jego miejsce; potem prosi o ponowne uruchomienie.
		/// </summary>
		public bool UpdateMainProgram(string program)
		{
			try
			{
				// An empty argument targets the file named in the version file inside the program
				// folder. If that name is not read yet, it falls back to the running program's own
				// file name.
				string cel = string.IsNullOrEmpty(program) ? Path.Combine(KatalogProgramu(), plik ?? Path.GetFileName(SciezkaProgramu())) : program;
				string nowy = cel + ".new";
				string stary = cel + ".old";
				if (!File.Exists(nowy))
					return false;
				// An old backup is removed first, because File.Move fails when the destination
				// exists.
				if (File.Exists(stary))
					File.Delete(stary);
				if (File.Exists(cel))
					File.Move(cel, stary);
				try
				{
					File.Move(nowy, cel);
				}
				catch (Exception)
				{
					// If the new file cannot take its place, the old one gets its name back.
					// Rethrowing makes the outer catch return false.
					if (!File.Exists(cel) && File.Exists(stary))
						File.Move(stary, cel);
					throw;
				}
				string wersja = NewProgramVersion.Length > 0 ? " do wersji " + WersjaTekst(int.Parse(NewProgramVersion, CultureInfo.InvariantCulture)) : "";
				Interaction.MsgBox("Program " + programName + " zaktualizowano" + wersja + "." + Wspolne_RALSAZA.NewLine(1) + "Uruchom program ponownie, aby pracować w nowej wersji.", MsgBoxStyle.Information, "Aktualizacja programu");
				return true;
			}
			catch (Exception)
			{
				return false;
			}
		}

		/// <summary>Numer wersji jako tekst: 162 daje "1.62".</summary>
		internal static string WersjaTekst(int wersja)
		{
			// For example, 162 gives "1.62", 5 gives "0.05" and 1205 gives "12.05".
			return (wersja / 100).ToString(CultureInfo.InvariantCulture) + "." + (wersja % 100).ToString("00", CultureInfo.InvariantCulture);
		}

		/// <summary>Adres pliku wersji: wpis UpdateUrl z .exe.config, a gdy pusty, adres z Init.</summary>
		private string AdresPlikuWersji()
		{
			string adres = null;
			try
			{
				// A malformed config file throws ConfigurationErrorsException, which is treated
				// the same as a missing entry.
				adres = ConfigurationManager.AppSettings["UpdateUrl"];
			}
			catch (ConfigurationErrorsException)
			{
				adres = null;
			}
			return string.IsNullOrWhiteSpace(adres) ? url : adres.Trim();
		}

		private bool NowaWersjaDostepna()
		{
			lock (blokada)
			{
				int nowa;
				// This is false while no version has been read, because "" does not parse. An
				// equal version is not newer, so it brings no offer.
				return int.TryParse(NewProgramVersion, NumberStyles.None, CultureInfo.InvariantCulture, out nowa) && nowa > wersjaProgramuInt;
			}
		}

		private static bool PoprawnaNazwaPliku(string nazwa)
		{
			// Rejects empty and dot names, invalid characters and any separator or drive colon, so
			// the name can only land inside the target folder.
			return !string.IsNullOrEmpty(nazwa) && nazwa != "." && nazwa != ".." && nazwa.IndexOfAny(Path.GetInvalidFileNameChars()) < 0 && nazwa.IndexOfAny(new[] { '/', '\\', ':' }) < 0;
		}

		/// <summary>Usuwa niepełny plik po nieudanym pobraniu.</summary>
		private static void UsunPlik(string sciezka)
		{
			try
			{
				if (sciezka != null && File.Exists(sciezka))
					File.Delete(sciezka);
			}
			catch (Exception ex)
			{
				Trace.WriteLine("Nie usunięto pliku " + sciezka + ": " + ex.Message);
			}
		}

		private static string SciezkaProgramu()
		{
			Assembly a = Assembly.GetEntryAssembly();
			// The entry assembly can be null when the process was not started by a managed
			// executable.
			return a != null ? a.Location : Application.ExecutablePath;
		}

		private static string KatalogProgramu()
		{
			return Path.GetDirectoryName(SciezkaProgramu());
		}

		private void PokazObrazek(ToolTip tt)
		{
			// The form may have closed while the background check was still running.
			if (pic.IsDisposed)
				return;
			tt.SetToolTip(pic, "Dostępna nowa wersja programu " + programName + ": " + WersjaTekst(int.Parse(NewProgramVersion, CultureInfo.InvariantCulture)) + Wspolne_RALSAZA.NewLine(1) + "Kliknij, aby pobrać i zainstalować.");
			pic.Cursor = Cursors.Hand;
			// Detaching before attaching keeps one handler even if the picture is shown more than
			// once.
			pic.Click -= pic_NowaWersja_Click;
			pic.Click += pic_NowaWersja_Click;
			pic.Visible = true;
		}

		private void pic_NowaWersja_Click(object sender, EventArgs e)
		{
			ZaproponujAktualizacje();
		}

		private void mnu_Aktualizacja_Click(object sender, EventArgs e)
		{
			// The menu path reads the version file synchronously and, unlike the background check,
			// reports the failure with the address.
			if (!UpdateInfoVersion())
			{
				Wspolne_RALSAZA.blad("~Nie można odczytać informacji o wersji programu: " + AdresPlikuWersji());
				return;
			}
			if (NowaWersjaDostepna())
				ZaproponujAktualizacje();
			else
				Wspolne_RALSAZA.info("Używana wersja programu: " + WersjaTekst(wersjaProgramuInt) + Wspolne_RALSAZA.NewLine(1) + "Wersja do pobrania: " + WersjaTekst(int.Parse(NewProgramVersion, CultureInfo.InvariantCulture)));
		}

		private void ZaproponujAktualizacje()
		{
			string pytanie = "Dostępna jest nowa wersja programu " + programName + (system.Length > 0 ? " dla " + system : "") + ": " + WersjaTekst(int.Parse(NewProgramVersion, CultureInfo.InvariantCulture)) + " (używana: " + WersjaTekst(wersjaProgramuInt) + ")." + Wspolne_RALSAZA.NewLine(1) + "Czy pobrać i zainstalować nową wersję?";
			if (Interaction.MsgBox(pytanie, MsgBoxStyle.Question | MsgBoxStyle.YesNo, "Aktualizacja programu") != MsgBoxResult.Yes)
				return;
			// UpdateMainProgram runs only after a complete .new file is in place.
			if (!DownloadUpdateFiles("", "", pg))
				Wspolne_RALSAZA.blad("~Błąd pobrania nowej wersji programu");
			else if (!UpdateMainProgram(""))
				Wspolne_RALSAZA.blad("~Błąd aktualizacji programu");
		}

		/// <summary>WebClient z czasem oczekiwania.</summary>
		private class WebClientCzas : WebClient
		{
			/// <summary>
			/// Holds the timeout in milliseconds.
			/// </summary>
			private readonly int czas;

			public WebClientCzas(int czas)
			{
				this.czas = czas;
			}

			protected override WebRequest GetWebRequest(Uri address)
			{
				WebRequest r = base.GetWebRequest(address);
				// Timeout covers obtaining the response, while ReadWriteTimeout also bounds each
				// read of an HTTP body.
				r.Timeout = czas;
				if (r is HttpWebRequest h)
					h.ReadWriteTimeout = czas;
				return r;
			}
		}
	}
}
