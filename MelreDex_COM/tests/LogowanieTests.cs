/*
 * Drives the GT login dialog from a timer while ShowDialog blocks the test thread. It first enters
 * a wrong password and then the correct one.
 */
using System.Data.SqlClient;
using System.Reflection;
using System.Windows.Forms;
using Xunit;

namespace MelreDex_COM.Tests
{
	/// <summary>Okno logowania GT na bazie GT_DEMO (Kowalski Jan, uz_Id 1, hasło "demo").</summary>
	public class LogowanieTests
	{
		[Fact]
		public void ZleHasloZostawiaOknoDoPonownejProby()
		{
			using (SqlConnection c = Baza.Otworz())
			using (GT_Login fm = new GT_Login())
			{
				Assert.True(fm.Init(c, "MelreDex_Testy", false, 1, ""));
				TextBox haslo = Pole<TextBox>(fm, "tx_Haslo");
				Button ok = Pole<Button>(fm, "bt_OK");
				int krok = 0, komunikaty = -1;
				string hasloPoBledzie = null;
				DialogResult wynikPoBledzie = DialogResult.Abort;
				DialogResult wynik = DialogResult.None;
				using (Timer t = new Timer { Interval = 200 })
				{
					// On the first tick the timer is stopped, so no tick runs again while the
					// message box is open, and a wrong password is submitted. The dialog must stay
					// open with DialogResult None and a cleared password field. The next tick
					// submits the right password, which must close the dialog with OK.
					t.Tick += (s, e) =>
					{
						if (!fm.Visible) return;
						if (krok++ == 0)
						{
							t.Stop();
							haslo.Text = "zle";
							komunikaty = Baza.ZamykajKomunikaty(() => ok.PerformClick());
							hasloPoBledzie = haslo.Text;
							wynikPoBledzie = fm.DialogResult;
							t.Start();
						}
						else
						{
							haslo.Text = "demo";
							ok.PerformClick();
						}
					};
					t.Start();
					wynik = fm.ShowDialog();
				}
				Assert.Equal(1, komunikaty);
				Assert.Equal(DialogResult.None, wynikPoBledzie);
				Assert.Equal("", hasloPoBledzie);
				Assert.Equal(DialogResult.OK, wynik);
				Assert.Equal(1, fm.fmResult);
			}
		}

		/// <summary>
		/// Reads a private instance field by name; with a wrong name GetField returns null and the
		/// call throws.
		/// </summary>
		private static T Pole<T>(object obj, string nazwa)
		{
			return (T)obj.GetType().GetField(nazwa, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(obj);
		}
	}
}
