/*
 * Shows a modal about box. Its label text is built by init from the program's version record. When
 * that record is missing, or has an empty name or a zero version, the text falls back to the name
 * and version of the entry assembly. Licence and system lines are added only when asked for. The
 * constructor only lays out the label and the button, so init must be called to fill in the text
 * and show the window.
 */
using System;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;

namespace MelreDex_COM
{
	/// <summary>Okno "O programie": nazwa, wersja i licencja programu.</summary>
	public class fm_about : Form
	{
		private readonly Label lb_Opis = new Label();
		private readonly Button bt_OK = new Button();

		public fm_about()
		{
			Text = "O programie";
			FormBorderStyle = FormBorderStyle.FixedDialog;
			MaximizeBox = false;
			MinimizeBox = false;
			ShowInTaskbar = false;
			StartPosition = FormStartPosition.CenterParent;
			ClientSize = new Size(420, 220);
			lb_Opis.Location = new Point(15, 15);
			lb_Opis.Size = new Size(390, 150);
			bt_OK.Text = "OK";
			bt_OK.Location = new Point(330, 180);
			bt_OK.DialogResult = DialogResult.OK;
			Controls.Add(lb_Opis);
			Controls.Add(bt_OK);
			AcceptButton = bt_OK;
			// The OK button is both the accept and the cancel button, so Enter and Escape both
			// close the dialog with OK.
			CancelButton = bt_OK;
		}

		/// <summary>
		/// Pokazuje okno modalnie. informacjeSystemowe dodaje wersję systemu i środowiska .NET,
		/// licencja dodaje podmiot licencji.
		/// </summary>
		public void init(bool informacjeSystemowe, bool licencja)
		{
			UpdateProgramVersion wersja = UpdateProgramVersion.Biezaca;
			// GetEntryAssembly returns null when the process was not started from a managed entry
			// point, so the executing assembly is used instead.
			Assembly program = Assembly.GetEntryAssembly() ?? Assembly.GetExecutingAssembly();
			string nazwa = wersja != null && wersja.NazwaProgramu.Length > 0 ? wersja.NazwaProgramu : program.GetName().Name;
			string opis = "Program: " + nazwa + Wspolne_RALSAZA.NewLine(1) + "Wersja: " + (wersja != null && wersja.WersjaProgramuInt > 0 ? UpdateProgramVersion.WersjaTekst(wersja.WersjaProgramuInt) : program.GetName().Version.ToString());
			if (licencja)
				opis += Wspolne_RALSAZA.NewLine(2) + (wersja?.Licencja != null ? wersja.Licencja.OpisLicencji() : "Brak informacji o licencji.");
			if (informacjeSystemowe)
				opis += Wspolne_RALSAZA.NewLine(2) + "System: " + Environment.OSVersion + Wspolne_RALSAZA.NewLine(1) + ".NET: " + Environment.Version;
			lb_Opis.Text = opis;
			Text = "O programie " + nazwa;
			ShowDialog();
		}
	}
}
