/*
 * Builds error and information message boxes with a fixed caption and holds a static lookup table
 * of group codes; error text is produced by blad_opis, which blad calls.
 */
using System;
using System.Data.OleDb;
using System.Data.OracleClient;
using System.Data.SqlClient;
using System.Drawing.Imaging;
using System.Management;
using System.Net.Mail;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace MelreDex_COM
{
	public partial class Wspolne_RALSAZA
	{
		/// <summary>
		/// Has 22 entries, so indexing outside 0–21 throws IndexOutOfRangeException.
		/// </summary>
		public static short[] relacja_dok_typ_fl_grupy = new short[] {-1, 10, 4, 10, 4, 11, 5, -1, -1, 12, 13, 12, 13, 12, 7, 9, 
        8, -1, -1, -1, -1, 6};

		public static string NewLine()
		{
			return Environment.NewLine;
		}

		public static string blad(string opis_par, Exception ex = null, SqlConnection mycon = null, string db = null)
		{
			string komunikat = "";
			bool powiadom_adm = true;
			// A null description shows no box and returns an empty string.
			if (opis_par != null)
			{
				// A leading "~" is stripped and clears powiadom_adm for blad_opis, so "~Brak
				// pliku" becomes "Brak pliku"; a lone "~" has length 1 and stays unchanged.
				if (opis_par.Length > 1 && Operators.CompareString(Strings.Left(opis_par, 1), "~", false) == 0)
				{
					opis_par = opis_par.Substring(1);
					powiadom_adm = false;
				}
				komunikat = Wspolne_RALSAZA.blad_opis(opis_par, ex, mycon, db, powiadom_adm);
				Interaction.MsgBox(komunikat, MsgBoxStyle.Critical, "Eksport Dokumentów w formacie XML dla Evbefen".Replace("_", " ").Trim());
			}
			return komunikat;
		}

		public static void info(string opis_par)
		{
			Interaction.MsgBox(opis_par, MsgBoxStyle.Information, "Eksport Dokumentów w formacie XML dla Evbefen".Replace("_", " ").Trim());
		}
	}
}
