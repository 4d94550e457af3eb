using System.Data.SqlClient;

namespace MelreDex_COM
{
	/// <summary>Dane połączenia z bazą GT i zalogowanego użytkownika GT.</summary>
	public class StructBazaSQL_NonCOM
	{
		public SqlConnection SqlConn;
		public int GTUserId = -1;
		public string GTUserNazwiskoImie = "";
		public string GTUserHaslo = "";
		public int GTWersja;
		public string GTNazwaPodmiotu = "";
		public string Serwer = "";
		public string Baza = "";
		public string Login = "";
		public string Haslo = "";
	}
}
