/*
 * Dialog that lists GT users from dbo.pd_Uzytkownik and accepts one only when a query finds a row
 * whose id and stored password both match the typed text. Init must run before the dialog is
 * shown. It stores the connection and program name, fills the combo, and preselects a user by the
 * given id or by the id remembered in the registry under the program. The OK handler runs the
 * check, remembers the user and password, writes the id to the registry and closes with OK; a
 * wrong password keeps the dialog open. After a successful login, UstawUzytkownikGT copies the
 * chosen user into a StructBazaSQL_NonCOM.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Drawing;
using System.Windows.Forms;

namespace MelreDex_COM
{
	/// <summary>
	/// Logowanie użytkownika GT: lista użytkowników bazy GT (dbo.pd_Uzytkownik) i hasło sprawdzane
	/// z zapisanym w bazie. Ostatni użytkownik jest pamiętany w rejestrze.
	/// </summary>
	public class GT_Login : Form
	{
		/// <summary>
		/// Registry value name for the id of the last user who logged in successfully; Init reads
		/// it and bt_OK_Click writes it.
		/// </summary>
		private const string RegUzytkownik = "LoginGT_Uzytkownik";

		/// <summary>Id wybranego użytkownika GT; -1 po anulowaniu (złe hasło zostawia okno otwarte).</summary>
		public int fmResult = -1;

		private readonly ComboBox cmb_Uzytkownik = new ComboBox();
		private readonly TextBox tx_Haslo = new TextBox();
		private readonly Button bt_OK = new Button();
		private readonly Button bt_Anuluj = new Button();
		/// <summary>
		/// conn and program are set by Init; wybrany and haslo are set only after a successful
		/// password check.
		/// </summary>
		private SqlConnection conn;
		private string program = "";
		private Uzytkownik wybrany;
		private string haslo = "";

		/// <summary>Pozycja listy użytkowników.</summary>
		private class Uzytkownik
		{
			public int Id;
			public string NazwiskoImie;
			public string Identyfikator;

			/// <summary>
			/// Text shown in the combo, in the form "Surname Name (identifier)".
			/// </summary>
			public override string ToString()
			{
				return NazwiskoImie + " (" + Identyfikator + ")";
			}
		}

		public GT_Login()
		{
			Text = "Logowanie do Subiekta GT";
			FormBorderStyle = FormBorderStyle.FixedDialog;
			MaximizeBox = false;
			MinimizeBox = false;
			ShowInTaskbar = false;
			StartPosition = FormStartPosition.CenterParent;
			ClientSize = new Size(360, 125);
			Controls.Add(new Label { Text = "Użytkownik:", Location = new Point(12, 18), AutoSize = true });
			Controls.Add(new Label { Text = "Hasło:", Location = new Point(12, 50), AutoSize = true });
			cmb_Uzytkownik.DropDownStyle = ComboBoxStyle.DropDownList;
			cmb_Uzytkownik.Location = new Point(110, 15);
			cmb_Uzytkownik.Width = 235;
			tx_Haslo.Location = new Point(110, 47);
			tx_Haslo.Width = 235;
			tx_Haslo.UseSystemPasswordChar = true;
			bt_OK.Text = "OK";
			bt_OK.Location = new Point(184, 85);
			bt_OK.Click += bt_OK_Click;
			bt_Anuluj.Text = "Anuluj";
			bt_Anuluj.Location = new Point(270, 85);
			bt_Anuluj.Click += bt_Anuluj_Click;
			Controls.AddRange(new Control[] { cmb_Uzytkownik, tx_Haslo, bt_OK, bt_Anuluj });
			AcceptButton = bt_OK;
			CancelButton = bt_Anuluj;
			// Typing starts in the password box, and Enter triggers OK through AcceptButton.
			ActiveControl = tx_Haslo;
		}

		/// <summary>
		/// Wczytuje użytkowników GT (tylko aktywnych, chyba że wszyscy). uzytkownikId: wybrany na
		/// starcie (-1: ostatni z rejestru programu); tytul: tytuł okna (pusty: domyślny). False z
		/// komunikatem, gdy listy nie można wczytać.
		/// </summary>
		public bool Init(SqlConnection conn, string program, bool wszyscy, int uzytkownikId, string tytul)
		{
			this.conn = conn;
			this.program = program ?? "";
			// Resets the result so a reused form does not report an earlier login.
			fmResult = -1;
			if (!string.IsNullOrEmpty(tytul))
				Text = tytul;
			DataTable dt = new DataTable();
			// Without wszyscy, only rows with uz_Status = 1 are listed, ordered by surname and
			// then first name, which is also the combo order.
			string sql = "SELECT uz_Id, uz_Identyfikator, uz_Imie, uz_Nazwisko FROM dbo.pd_Uzytkownik" + (wszyscy ? "" : " WHERE uz_Status = 1") + " ORDER BY uz_Nazwisko, uz_Imie";
			if (!Wspolne_RALSAZA.sql_Select(conn, true, dt, sql, "Błąd odczytu użytkowników GT"))
				return false;
			if (dt.Rows.Count == 0)
			{
				Wspolne_RALSAZA.blad("Brak użytkowników w bazie GT", null, conn, null);
				return false;
			}
			// A negative id means the registry is used; any exception while reading gives -1,
			// which matches no user.
			if (uzytkownikId < 0)
			{
				try
				{
					uzytkownikId = new RegistryConfiguration(this.program, false).ReadRegConfigKey(RegUzytkownik, -1);
				}
				catch (Exception)
				{
					uzytkownikId = -1;
				}
			}
			cmb_Uzytkownik.Items.Clear();
			foreach (DataRow rw in dt.Rows)
			{
				// Tekst turns NULL into an empty string, and the final Trim removes the space left
				// when one name part is empty.
				Uzytkownik u = new Uzytkownik { Id = Convert.ToInt32(rw["uz_Id"]), NazwiskoImie = (Tekst(rw["uz_Nazwisko"]) + " " + Tekst(rw["uz_Imie"])).Trim(), Identyfikator = Tekst(rw["uz_Identyfikator"]) };
				cmb_Uzytkownik.Items.Add(u);
				if (u.Id == uzytkownikId)
					cmb_Uzytkownik.SelectedItem = u;
			}
			// Falls back to the first user; the list is not empty because of the check above.
			if (cmb_Uzytkownik.SelectedIndex < 0)
				cmb_Uzytkownik.SelectedIndex = 0;
			return true;
		}

		/// <summary>Ustawia w danych połączenia zalogowanego użytkownika GT.</summary>
		public void UstawUzytkownikGT(StructBazaSQL_NonCOM baza)
		{
			// Before a successful OK, wybrany is null and the connection data is left unchanged.
			if (wybrany == null)
				return;
			baza.GTUserId = wybrany.Id;
			baza.GTUserNazwiskoImie = wybrany.NazwiskoImie;
			baza.GTUserHaslo = haslo;
		}

		private void bt_OK_Click(object sender, EventArgs e)
		{
			Uzytkownik u = cmb_Uzytkownik.SelectedItem as Uzytkownik;
			if (u == null)
			{
				cmb_Uzytkownik.Focus();
				return;
			}
			DataTable dt = new DataTable();
			// The id is passed as Int and the typed password as NVarChar(50).
			SqlParameter[] par = { new SqlParameter("@id", SqlDbType.Int) { Value = u.Id }, new SqlParameter("@haslo", SqlDbType.NVarChar, 50) { Value = tx_Haslo.Text } };
			fmResult = -1;
			// A row comes back only when the id exists and the stored password, with NULL treated
			// as empty, equals the typed text, so an empty box matches a user with no password.
			if (Wspolne_RALSAZA.sql_Select(conn, true, dt, "SELECT uz_Id FROM dbo.pd_Uzytkownik WHERE uz_Id = @id AND ISNULL(uz_Haslo, '') = @haslo", "Błąd sprawdzania hasła użytkownika GT", null, 30, par))
			{
				if (dt.Rows.Count == 1)
				{
					wybrany = u;
					haslo = tx_Haslo.Text;
					fmResult = u.Id;
					try
					{
						// A failed registry write is only reported; the login still succeeds.
						new RegistryConfiguration(program, false).WriteRegConfigKey(RegUzytkownik, u.Id);
					}
					catch (Exception ex)
					{
						Wspolne_RALSAZA.blad("~Nie zapamiętano użytkownika w rejestrze", ex);
					}
				}
				else
				{
					// Złe hasło: okno zostaje otwarte do ponownej próby.
					Wspolne_RALSAZA.blad("~Nieprawidłowe hasło użytkownika " + u.NazwiskoImie + ".");
					tx_Haslo.Clear();
					tx_Haslo.Focus();
					return;
				}
			}
			// Reached after a success, or when the query itself returned false (fmResult is still
			// -1), which closes the dialog with Cancel.
			DialogResult = fmResult >= 0 ? DialogResult.OK : DialogResult.Cancel;
			Close();
		}

		private void bt_Anuluj_Click(object sender, EventArgs e)
		{
			fmResult = -1;
			DialogResult = DialogResult.Cancel;
			Close();
		}

		private static string Tekst(object o)
		{
			return o == DBNull.Value ? "" : o.ToString().Trim();
		}
	}
}
