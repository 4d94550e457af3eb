using System;
using System.Data;
using System.Data.SqlClient;
using System.Windows.Forms;

namespace MelreDex_COM
{
	/// <summary>
	/// Wybór magazynu GT (aktywne magazyny dbo.sl_Magazyn) z menu na LinkLabel, z opcją "(dowolny)".
	/// </summary>
	public class GT_WyborMagazynu
	{
		private readonly ComboMenuBox cmbM = new ComboMenuBox();

		/// <summary>
		/// Czyta magazyny i przygotowuje menu na linku; id: magazyn wybrany na starcie (-1: "(dowolny)").
		/// dowolny: menu ma opcję "(dowolny)". False gdy odczyt się nie udał.
		/// </summary>
		public bool Init(LinkLabel link, SqlConnection conn, int id, bool dowolny)
		{
			DataTable dt = new DataTable();
			if (!Wspolne_RALSAZA.sql_Select(conn, true, dt, "SELECT mag_Id, mag_Symbol, mag_Nazwa FROM dbo.sl_Magazyn WHERE mag_Status=1 ORDER BY mag_Symbol", "Błąd odczytu magazynów"))
				return false;
			dt.Columns.Add("mag_Tekst", typeof(string));
			foreach (DataRow w in dt.Rows)
				w["mag_Tekst"] = Convert.ToString(w["mag_Symbol"]).Trim() + " - " + Convert.ToString(w["mag_Nazwa"]).Trim();
			if (!cmbM.Init(link, dowolny, "(dowolny)", false, "(brak)"))
				return false;
			return cmbM.Dodaj(dt, "mag_Id", "mag_Tekst", id, "");
		}

		/// <summary>Id wybranego magazynu (-1 "(dowolny)", -2 gdy nic nie wybrano).</summary>
		public int MagazynId
		{
			get { return cmbM.WybraneId; }
		}

		/// <summary>True gdy wybrano "(dowolny)".</summary>
		public bool MagazynDowolny
		{
			get { return cmbM.WybranaOpcjaDowolny; }
		}

		/// <summary>
		/// Procedura uruchamiana jako procedura(null, null) po zmianie magazynu; zastępuje poprzednią, null
		/// ją usuwa.
		/// </summary>
		public void DodajUruchomienieProceduryPoZmianieMagazynu(LinkLabelLinkClickedEventHandler procedura)
		{
			cmbM.DodajUruchomienieProceduryPoZmianieWyboru(procedura);
		}
	}
}
