using System;
using System.Data;
using System.Windows.Forms;

namespace MelreDex_COM
{
	/// <summary>
	/// Lista wyboru (ComboBox DropDownList) z identyfikatorem przy każdej pozycji. Pozycja listy o
	/// indeksie i to wiersz i tabeli Items (kolumny "id" i "text").
	/// </summary>
	public class ComboBoxData
	{
		private readonly ComboBox cmb;
		private readonly DataTable pozycje;

		/// <summary>Przejmuje listę: czyści jej dotychczasowe pozycje i ustawia DropDownList.</summary>
		public ComboBoxData(ComboBox combo)
		{
			if (combo == null)
				throw new ArgumentNullException(nameof(combo));
			cmb = combo;
			cmb.DataSource = null;
			cmb.Items.Clear();
			cmb.DropDownStyle = ComboBoxStyle.DropDownList;
			pozycje = new DataTable("ComboBoxData");
			pozycje.Columns.Add("id", typeof(int));
			pozycje.Columns.Add("text", typeof(string));
		}

		/// <summary>Pozycje listy: kolumny "id" i "text", w kolejności listy.</summary>
		public DataTable Items
		{
			get { return pozycje; }
		}

		/// <summary>Indeks wybranej pozycji; -1 gdy nic nie wybrano.</summary>
		public int SelectedIndex
		{
			get { return cmb.SelectedIndex; }
		}

		/// <summary>Id wybranej pozycji; -1 gdy nic nie wybrano.</summary>
		public int SelectedId
		{
			get
			{
				int i = cmb.SelectedIndex;
				if (i < 0 || i >= pozycje.Rows.Count)
					return -1;
				return (int)pozycje.Rows[i]["id"];
			}
		}

		/// <summary>Dodaje jedną pozycję na końcu listy.</summary>
		public void Add(int id, string text)
		{
			pozycje.Rows.Add(id, text ?? "");
			cmb.Items.Add(text ?? "");
		}

		/// <summary>
		/// Dodaje wiersze tabeli (id z kolumny idCol, tekst z textCol). filtr to wyrażenie DataTable.Select
		/// wybierające wiersze; pusty dodaje wszystkie. Wiersze bez id są pomijane.
		/// </summary>
		public void Add(DataTable dt, string idCol, string textCol, string filtr)
		{
			DataRow[] wiersze = string.IsNullOrEmpty(filtr) ? dt.Select() : dt.Select(filtr);
			foreach (DataRow w in wiersze)
			{
				if (w[idCol] == DBNull.Value)
					continue;
				Add(Convert.ToInt32(w[idCol]), Convert.ToString(w[textCol]));
			}
		}

		/// <summary>Usuwa wszystkie pozycje.</summary>
		public void Clear()
		{
			cmb.Items.Clear();
			pozycje.Rows.Clear();
		}

		/// <summary>Wybiera pozycję o podanym id; gdy jej nie ma, nic nie jest wybrane.</summary>
		public void SetSelectedID(int id)
		{
			int indeks = -1;
			for (int i = 0; i < pozycje.Rows.Count; i++)
			{
				if ((int)pozycje.Rows[i]["id"] == id)
				{
					indeks = i;
					break;
				}
			}
			cmb.SelectedIndex = indeks;
		}

		/// <summary>Usuwa wybór (nic nie jest wybrane).</summary>
		public void Unselected()
		{
			cmb.SelectedIndex = -1;
		}
	}
}
