/*
 * Reads and writes named int and string values under a per-program subkey of the current user's
 * registry hive. Each call opens the key, uses it and closes it again.
 */
using Microsoft.Win32;

namespace MelreDex_COM
{
	/// <summary>Ustawienia programu w rejestrze: HKCU\Software\&lt;program&gt;.</summary>
	public class RegistryConfiguration
	{
		private readonly string klucz;

		public RegistryConfiguration(string program, bool maszyna)
		{
			klucz = @"Software\" + program;
		}

		/// <summary>
		/// When the key does not exist yet, the result is null, so both readers fall back to their
		/// default.
		/// </summary>
		private object Czytaj(string nazwa)
		{
			using (RegistryKey k = Registry.CurrentUser.OpenSubKey(klucz))
				return k?.GetValue(nazwa);
		}

		private void Zapisz(string nazwa, object wartosc)
		{
			using (RegistryKey k = Registry.CurrentUser.CreateSubKey(klucz))
				k.SetValue(nazwa, wartosc);
		}

		public int ReadRegConfigKey(string nazwa, int domyslna)
		{
			object w = Czytaj(nazwa);
			// Only a value stored as a registry integer matches; a string such as "5" under this
			// name yields the default.
			return w is int i ? i : domyslna;
		}

		public string ReadRegConfigKey(string nazwa, string domyslna)
		{
			object w = Czytaj(nazwa);
			return w is string s ? s : domyslna;
		}

		public void WriteRegConfigKey(string nazwa, int wartosc)
		{
			Zapisz(nazwa, wartosc);
		}

		public void WriteRegConfigKey(string nazwa, string wartosc)
		{
			Zapisz(nazwa, wartosc);
		}
	}
}
