using System;
using System.Collections.Generic;
using System.Data.SQLite;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using SyncComuniAceSqlCE;
using Xunit;

namespace SyncComuniAceSqlCE.Tests
{
	// Drives the real frmMain (Load, buttons) on SQLite archives in a temporary folder, which is also
	// the application-data folder where EcSystem finds EC700.ini and EcArch.ini. Message boxes are
	// answered by a timer that sets the open dialog's DialogResult.
	public class SyncComuniTests : IDisposable
	{
		const string Cols = "Comune TEXT, Provincia TEXT, GradiGiorno INTEGER";
		readonly string mstrDir = Path.Combine(Path.GetTempPath(), "synccomuni-" + Guid.NewGuid().ToString("N"));
		readonly string mstrSource, mstrDest;

		public SyncComuniTests()
		{
			Directory.CreateDirectory(Path.Combine(mstrDir, "Windows"));
			Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", mstrDir);
			File.WriteAllText(Path.Combine(mstrDir, "Windows", "EC700.ini"), "[PERCORSI]\r\nARCHIVIUT=" + mstrDir + "/src\r\n");
			File.WriteAllText(Path.Combine(mstrDir, "Windows", "EcArch.ini"), "[PERCORSI]\r\nARCHDITTEUT=" + mstrDir + "/dst\r\n");
			mstrSource = mstrDir + "/src\\UsFile.data";
			mstrDest = mstrDir + "/dst\\UsClima.sdf";
		}

		public void Dispose()
		{
			Directory.Delete(mstrDir, true);
		}

		// Makes dir/name with table Comuni (cols) and the given rows.
		string Archive(string sub, string name, string cols, params object[][] rows)
		{
			Directory.CreateDirectory(Path.Combine(mstrDir, sub));
			string path = Path.Combine(mstrDir, sub, name);
			using (var cnn = new SQLiteConnection("Data Source=" + path)) {
				cnn.Open();
				var cmd = new SQLiteCommand("CREATE TABLE Comuni (" + cols + ")", cnn);
				cmd.ExecuteNonQuery();
				foreach (var row in rows) {
					cmd = new SQLiteCommand("INSERT INTO Comuni VALUES (@c, @p, @g)", cnn);
					cmd.Parameters.AddWithValue("@c", row[0]);
					cmd.Parameters.AddWithValue("@p", row[1]);
					cmd.Parameters.AddWithValue("@g", row[2]);
					cmd.ExecuteNonQuery();
				}
			}
			return path;
		}

		void SampleArchives(string destCols = Cols)
		{
			Archive("src", "UsFile.data", Cols, new object[] { "Bergamo", "BG", 2533 }, new object[] { "Brescia", "BS", 2410 }, new object[] { "Como", "CO", 2228 });
			Archive("dst", "UsClima.sdf", destCols, new object[] { "Brescia", "BS", 2400 });
		}

		// Destination rows as "Comune Provincia GradiGiorno", sorted.
		List<string> DestRows()
		{
			var lst = new List<string>();
			using (var cnn = new SQLiteConnection("Data Source=" + Path.Combine(mstrDir, "dst", "UsClima.sdf"))) {
				cnn.Open();
				using (var rdr = new SQLiteCommand("SELECT * FROM Comuni ORDER BY Comune", cnn).ExecuteReader())
					while (rdr.Read())
						lst.Add(string.Join(" ", Enumerable.Range(0, rdr.FieldCount).Select(i => Convert.ToString(rdr[i]))));
			}
			return lst;
		}

		// Shows frmMain (its Load runs) and runs test on it; every message box that opens meanwhile
		// is answered with answer. Returns the message boxes' texts.
		static List<string> WithForm(DialogResult answer, Action<frmMain, CheckedListBox, Button, ToolStripItem> test)
		{
			var texts = new List<string>();
			var frm = new frmMain();
			using (var tmr = new Timer { Interval = 50 }) {
				tmr.Tick += (s, e) => {
					foreach (Form f in Application.OpenForms.Cast<Form>().ToList()) {
						if (f is frmMain || f.DialogResult != DialogResult.None) continue;
						texts.Add((string)f.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(f));
						f.DialogResult = answer;
					}
				};
				tmr.Start();
				try {
					frm.Show();
					Application.DoEvents();
					test(frm, (CheckedListBox)frm.Controls["lstComuni"], (Button)frm.Controls["cmdCopy"],
						((StatusStrip)frm.Controls["StatusStrip1"]).Items["lblStatus"]);
				} finally {
					frm.Close();
				}
			}
			return texts;
		}

		static void Check(CheckedListBox lst, params int[] idx)
		{
			foreach (int i in idx) lst.SetItemChecked(i, true);
		}

		[Fact]
		public void LoadFillsThePathsAndListsEachMunicipality()
		{
			SampleArchives();
			var msgs = WithForm(DialogResult.OK, (frm, lst, cmd, status) => {
				Assert.Equal(mstrSource, frm.Controls["txtSource"].Text);
				Assert.Equal(mstrDest, frm.Controls["txtDest"].Text);
				Assert.Equal(new[] { "Bergamo (BG)", "Brescia (BS)", "Como (CO)" }, lst.Items.Cast<string>());
				Assert.True(cmd.Enabled);
				Assert.Equal("Selezionare i comuni da copiare e premere \"Copia dati\"", status.Text);
			});
			Assert.Empty(msgs);
		}

		[Fact]
		public void LoadReportsAMissingSourceAMissingTableAndAnEmptyTable()
		{
			Archive("dst", "UsClima.sdf", Cols);
			var msgs = WithForm(DialogResult.OK, (frm, lst, cmd, status) => {
				Assert.Equal("Errore apertura archivio sorgente", status.Text);
				Assert.False(cmd.Enabled);
			});
			Assert.StartsWith("Errore apertura archivio sorgente: ", Assert.Single(msgs));

			string src = Archive("src", "UsFile.data", "Nome TEXT");
			using (var cnn = new SQLiteConnection("Data Source=" + src)) {
				cnn.Open();
				new SQLiteCommand("ALTER TABLE Comuni RENAME TO Altro", cnn).ExecuteNonQuery();
			}
			msgs = WithForm(DialogResult.OK, (frm, lst, cmd, status) => {
				Assert.Equal("Errore lettura archivio sorgente", status.Text);
				Assert.False(cmd.Enabled);
			});
			Assert.StartsWith("Errore lettura archivio sorgente: ", Assert.Single(msgs));

			File.Delete(src);
			Archive("src", "UsFile.data", Cols);
			msgs = WithForm(DialogResult.OK, (frm, lst, cmd, status) => {
				Assert.Equal("Nessun dato presente nell'archivio sorgente", status.Text);
				Assert.False(cmd.Enabled);
				Assert.Equal(0, lst.Items.Count);
			});
			Assert.Empty(msgs);
		}

		[Fact]
		public void SelectAllAndDeselectAllCheckAndUncheckEveryRow()
		{
			SampleArchives();
			WithForm(DialogResult.OK, (frm, lst, cmd, status) => {
				Check(lst, 1);
				((Button)frm.Controls["cmdSelTutti"]).PerformClick();
				Assert.Equal(new[] { 0, 1, 2 }, lst.CheckedIndices.Cast<int>());
				((Button)frm.Controls["cmdDeselTutti"]).PerformClick();
				Assert.Equal(0, lst.CheckedItems.Count);
			});
		}

		[Fact]
		public void CopyInsertsANewMunicipalityAndReplacesAPresentOneOnYes()
		{
			SampleArchives();
			var msgs = WithForm(DialogResult.Yes, (frm, lst, cmd, status) => {
				Check(lst, 0, 1);
				cmd.PerformClick();
				Assert.Equal("Copia dati completata correttamente", status.Text);
			});
			Assert.Equal(new[] { "Attenzione: il comune di Brescia (BS) è già presente nell'archivio destinazione. Si vuole sostituirlo?" }, msgs);
			Assert.Equal(new[] { "Bergamo BG 2533", "Brescia BS 2410" }, DestRows());
		}

		[Fact]
		public void CopyLeavesAPresentMunicipalityAsItWasOnNo()
		{
			SampleArchives();
			var msgs = WithForm(DialogResult.No, (frm, lst, cmd, status) => {
				Check(lst, 1, 2);
				cmd.PerformClick();
				Assert.Equal("Copia dati completata correttamente", status.Text);
			});
			Assert.Single(msgs);
			Assert.Equal(new[] { "Brescia BS 2400", "Como CO 2228" }, DestRows());
		}

		[Fact]
		public void CopyReportsNothingCheckedAMissingDestinationAndAFailedInsert()
		{
			Archive("src", "UsFile.data", Cols, new object[] { "Brescia", "BS", 2410 });
			var msgs = WithForm(DialogResult.OK, (frm, lst, cmd, status) => {
				cmd.PerformClick();
				Assert.Equal("Attenzione: nessun comune selezionato!", status.Text);
				Check(lst, 0);
				cmd.PerformClick();
				Assert.Equal("Errore apertura archivio destinazione", status.Text);
			});
			Assert.StartsWith("Errore apertura archivio destinazione: ", Assert.Single(msgs));

			// The destination lacks a source column: the INSERT fails and the DELETE before it is
			// rolled back with it.
			Archive("dst", "UsClima.sdf", "Comune TEXT, Provincia TEXT, Zona TEXT", new object[] { "Brescia", "BS", "E" });
			msgs = WithForm(DialogResult.Yes, (frm, lst, cmd, status) => {
				Check(lst, 0);
				cmd.PerformClick();
				Assert.Equal("Errore inserimento dati", status.Text);
			});
			Assert.Equal(2, msgs.Count);
			Assert.StartsWith("Errore inserimento dati: ", msgs[1]);
			Assert.Equal(new[] { "Brescia BS E" }, DestRows());
		}
	}
}
