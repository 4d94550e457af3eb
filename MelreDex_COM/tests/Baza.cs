using System;
using System.Data.SqlClient;
using System.Windows.Forms;

// Testy pokazują i zamykają okna komunikatów jednego procesu: klasy testów nie mogą biec równolegle.
[assembly: Xunit.CollectionBehavior(DisableTestParallelization = true)]

namespace MelreDex_COM.Tests
{
	/// <summary>Połączenie z demonstracyjną bazą GT (stand-in stubs/sqlserver) i zamykanie okien komunikatów.</summary>
	internal static class Baza
	{
		public const string Polaczenie = "Data Source=127.0.0.1;Initial Catalog=GT_DEMO;User ID=sa;Password=Demo123!";

		public static SqlConnection Otworz()
		{
			SqlConnection c = new SqlConnection(Polaczenie);
			c.Open();
			return c;
		}

		/// <summary>Wykonuje akcję, zamykając każde okno komunikatu, które się w niej pokaże; zwraca ich liczbę.</summary>
		public static int ZamykajKomunikaty(Action akcja)
		{
			var zamkniete = new System.Collections.Generic.HashSet<Form>();
			using (Timer t = new Timer { Interval = 200 })
			{
				t.Tick += (s, e) =>
				{
					foreach (Form f in new System.Collections.ArrayList(Application.OpenForms))
						if (f.GetType().Name.Contains("MessageBox") && zamkniete.Add(f)) f.Close();
				};
				t.Start();
				akcja();
			}
			return zamkniete.Count;
		}
	}
}
