using System;
using System.Drawing;
using System.Windows.Forms;

namespace MelreDex_COM
{
	/// <summary>
	/// Okno połączenia z bazą SQL: serwer, baza, login i hasło SQL. Ostatni serwer i login są
	/// pamiętane w rejestrze (HKCU\Software\&lt;regProjXml&gt;), baza tylko przy ZapiszWybranaBaze.
	/// </summary>
	public class fm_konfiguracja_bazy : Form
	{
		/// <summary>Do czego służy okno.</summary>
		public enum RodzajUzyciaEnum
		{
			/// <summary>Logowanie do bazy GT przy starcie programu</summary>
			LoginGT,
			/// <summary>Zmiana ustawień połączenia</summary>
			KonfiguracjaBazy
		}

		/// <summary>Które bazy wolno wybrać.</summary>
		public enum RodzajBazLoginEnum
		{
			/// <summary>Dowolna baza wpisana przez użytkownika</summary>
			Wszystkie,
			/// <summary>Tylko baza podana w Init (pole zablokowane)</summary>
			TylkoPodana
		}

		/// <summary>Czy zapamiętać wybraną bazę w rejestrze.</summary>
		public enum ZapiszWybranaBazeEnum
		{
			NieZapisujWybranejBazy,
			ZapiszWybranaBaze
		}

		private const string RegSerwer = "LoginGT_Serwer";
		private const string RegLogin = "LoginGT_Login";
		private const string RegBaza = "LoginGT_Baza";

		/// <summary>True, gdy program uruchomiono z wnętrza GT (dane użytkownika GT przekazane przez GT).</summary>
		public bool com_dll;
		public int com_GTUserID = -1;
		public string com_GTUserNazwiskoImie = "";
		public string com_GTUserPasswd = "";
		/// <summary>True po zatwierdzeniu okna przyciskiem OK.</summary>
		public bool fmResult;

		private readonly TextBox tx_Serwer = new TextBox();
		private readonly TextBox tx_Baza = new TextBox();
		private readonly TextBox tx_Login = new TextBox();
		private readonly TextBox tx_Haslo = new TextBox();
		private readonly Button bt_OK = new Button();
		private readonly Button bt_Anuluj = new Button();
		private readonly ToolTip tt = new ToolTip();
		private string regProjXml = "";
		private ZapiszWybranaBazeEnum zapiszBaze;

		public fm_konfiguracja_bazy()
		{
			Text = "Połączenie z bazą danych";
			FormBorderStyle = FormBorderStyle.FixedDialog;
			MaximizeBox = false;
			MinimizeBox = false;
			ShowInTaskbar = false;
			StartPosition = FormStartPosition.CenterParent;
			ClientSize = new Size(360, 190);
			int y = 15;
			foreach (Tuple<string, TextBox> p in new[] { Tuple.Create("Serwer:", tx_Serwer), Tuple.Create("Baza danych:", tx_Baza), Tuple.Create("Login SQL:", tx_Login), Tuple.Create("Hasło:", tx_Haslo) })
			{
				Controls.Add(new Label { Text = p.Item1, Location = new Point(12, y + 3), AutoSize = true });
				p.Item2.Location = new Point(110, y);
				p.Item2.Width = 235;
				Controls.Add(p.Item2);
				y += 32;
			}
			tx_Haslo.UseSystemPasswordChar = true;
			bt_OK.Text = "OK";
			bt_OK.Location = new Point(184, 150);
			bt_OK.Click += bt_OK_Click;
			bt_Anuluj.Text = "Anuluj";
			bt_Anuluj.Location = new Point(270, 150);
			bt_Anuluj.Click += bt_Anuluj_Click;
			Controls.Add(bt_OK);
			Controls.Add(bt_Anuluj);
			AcceptButton = bt_OK;
			CancelButton = bt_Anuluj;
		}

		/// <summary>
		/// Przygotowuje okno (pokazuje je wywołujący przez ShowDialog). Puste serwer, baza, login: z
		/// rejestru. serwerZablokowany blokuje zmianę podanego serwera. False, gdy dane są niepełne.
		/// </summary>
		public bool Init(Form owner, RodzajUzyciaEnum rodzajUzycia, string regProj, string regProjXml, RodzajBazLoginEnum rodzajBaz, string serwer, string baza, string login, bool serwerZablokowany, ZapiszWybranaBazeEnum zapiszBaze)
		{
			// Program nie ma sposobu uruchomienia z wnętrza GT, więc dane użytkownika GT nigdy nie
			// przychodzą z GT: com_dll zostaje false i użytkownika wybiera okno GT_Login.
			com_dll = false;
			fmResult = false;
			this.regProjXml = regProjXml ?? "";
			this.zapiszBaze = zapiszBaze;
			Text = (rodzajUzycia == RodzajUzyciaEnum.LoginGT ? "Logowanie do bazy GT" : "Połączenie z bazą danych") + (string.IsNullOrEmpty(regProj) ? "" : " - " + regProj);
			bt_OK.Text = rodzajUzycia == RodzajUzyciaEnum.LoginGT ? "Zaloguj" : "OK";
			if (owner != null)
				Icon = owner.Icon;
			try
			{
				RegistryConfiguration reg = new RegistryConfiguration(this.regProjXml, false);
				tx_Serwer.Text = string.IsNullOrEmpty(serwer) ? reg.ReadRegConfigKey(RegSerwer, "") : serwer;
				tx_Login.Text = string.IsNullOrEmpty(login) ? reg.ReadRegConfigKey(RegLogin, "") : login;
				tx_Baza.Text = string.IsNullOrEmpty(baza) && zapiszBaze == ZapiszWybranaBazeEnum.ZapiszWybranaBaze ? reg.ReadRegConfigKey(RegBaza, "") : baza ?? "";
			}
			catch (Exception ex)
			{
				Wspolne_RALSAZA.blad("Błąd odczytu ustawień połączenia z rejestru", ex);
				return false;
			}
			if (serwerZablokowany && tx_Serwer.Text.Length == 0 || rodzajBaz == RodzajBazLoginEnum.TylkoPodana && string.IsNullOrEmpty(baza))
			{
				Wspolne_RALSAZA.blad("Nie podano serwera lub bazy danych do logowania");
				return false;
			}
			tx_Serwer.ReadOnly = serwerZablokowany;
			tx_Baza.ReadOnly = rodzajBaz == RodzajBazLoginEnum.TylkoPodana;
			ActiveControl = tx_Serwer.Text.Length == 0 ? tx_Serwer : tx_Baza.Text.Length == 0 ? tx_Baza : tx_Login.Text.Length == 0 ? tx_Login : tx_Haslo;
			return true;
		}

		/// <summary>Kopiuje serwer, bazę, login i hasło do danych połączenia.</summary>
		public void UstawSQLDaneBaza(StructBazaSQL_NonCOM baza)
		{
			baza.Serwer = tx_Serwer.Text.Trim();
			baza.Baza = tx_Baza.Text.Trim();
			baza.Login = tx_Login.Text.Trim();
			baza.Haslo = tx_Haslo.Text;
		}

		private void bt_OK_Click(object sender, EventArgs e)
		{
			foreach (TextBox tx in new[] { tx_Serwer, tx_Baza, tx_Login })
			{
				if (tx.Text.Trim().Length == 0)
				{
					Wspolne_RALSAZA.TipShowUni(tx, tt, "Uzupełnij pole", true, 1.5);
					tx.Focus();
					return;
				}
			}
			try
			{
				RegistryConfiguration reg = new RegistryConfiguration(regProjXml, false);
				reg.WriteRegConfigKey(RegSerwer, tx_Serwer.Text.Trim());
				reg.WriteRegConfigKey(RegLogin, tx_Login.Text.Trim());
				if (zapiszBaze == ZapiszWybranaBazeEnum.ZapiszWybranaBaze)
					reg.WriteRegConfigKey(RegBaza, tx_Baza.Text.Trim());
			}
			catch (Exception ex)
			{
				Wspolne_RALSAZA.blad("~Nie zapamiętano ustawień połączenia w rejestrze", ex);
			}
			fmResult = true;
			DialogResult = DialogResult.OK;
			Close();
		}

		private void bt_Anuluj_Click(object sender, EventArgs e)
		{
			fmResult = false;
			DialogResult = DialogResult.Cancel;
			Close();
		}
	}
}
