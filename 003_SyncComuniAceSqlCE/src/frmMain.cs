/*
 * Copies rows of a Comuni table from an ACE-opened source archive into a SQL Server CE
 * destination, letting the user choose which rows go across. On load the form reads both paths
 * from ini settings, opens the source connection and reads every Comuni row once. For each row it
 * stores an INSERT-ready column list and value list, plus the name and province, in four parallel
 * lists whose index matches the row's position in the checked list box. The copy button opens the
 * destination and, for each checked index, replaces or inserts that row in its own transaction.
 * The source connection stays open for the form's lifetime and is closed on FormClosing.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.Drawing;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using Valvano;
namespace SyncComuniAceSqlCE
{
	[Microsoft.VisualBasic.CompilerServices.DesignerGenerated()]
	public class frmMain : System.Windows.Forms.Form
	{
	
		/// <summary>
		/// The Load and FormClosing handlers and the helper lists are set up before
		/// InitializeComponent, so they already exist when the designer code assigns the controls.
		/// </summary>
		public frmMain()
		{
			this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(frmMain_FormClosing);
			this.Load += new System.EventHandler(frmMain_Load);
			mobjSourceCnn = new System.Data.OleDb.OleDbConnection();
			mstrErr = "";
			mlstFields = new List<string>();
			mlstValues = new List<string>();
			mlstComuni = new List<string>();
			mlstProvince = new List<string>();
			//Chiamata richiesta dalla finestra di progettazione.
			InitializeComponent();
		}
		
		#region Inizializzazione locale
		/// <summary>
		/// Releases the designer component container, and in the finally block always lets the base
		/// Form dispose even if that fails.
		/// </summary>
		[System.Diagnostics.DebuggerNonUserCode()]
		protected override void Dispose(bool disposing)
		{
			try {
				if (disposing && ((components != null))) {
					components.Dispose();
				}
			}
			finally {
				base.Dispose(disposing);
			}
		}
		
		private System.ComponentModel.IContainer components;

		//NOTA: la procedura che segue è richiesta da Progettazione Windows Form
		//Può essere modificata in Progettazione Windows Form.  
		//Non modificarla nell'editor del codice.
		[System.Diagnostics.DebuggerStepThrough()]
		private void InitializeComponent()
		{
			this.Label1 = new System.Windows.Forms.Label();
			this.Label2 = new System.Windows.Forms.Label();
			this.txtSource = new System.Windows.Forms.TextBox();
			this.txtDest = new System.Windows.Forms.TextBox();
			this.cmdCopy = new System.Windows.Forms.Button();
			this.StatusStrip1 = new System.Windows.Forms.StatusStrip();
			this.lblStatus = new System.Windows.Forms.ToolStripStatusLabel();
			this.progressBar = new System.Windows.Forms.ToolStripProgressBar();
			this.lstComuni = new System.Windows.Forms.CheckedListBox();
			this.cmdSelTutti = new System.Windows.Forms.Button();
			this.cmdDeselTutti = new System.Windows.Forms.Button();
			this.StatusStrip1.SuspendLayout();
			this.SuspendLayout();
			//
			//Label1
			//
			this.Label1.AutoSize = true;
			this.Label1.Location = new System.Drawing.Point(12, 16);
			this.Label1.Name = "Label1";
			this.Label1.Size = new System.Drawing.Size(96, 13);
			this.Label1.TabIndex = 0;
			this.Label1.Text = "Percorso sorgente:";
			//
			//Label2
			//
			this.Label2.AutoSize = true;
			this.Label2.Location = new System.Drawing.Point(12, 42);
			this.Label2.Name = "Label2";
			this.Label2.Size = new System.Drawing.Size(114, 13);
			this.Label2.TabIndex = 1;
			this.Label2.Text = "Percorso destinazione:";
			//
			//txtSource
			//
			this.txtSource.Location = new System.Drawing.Point(132, 12);
			this.txtSource.Name = "txtSource";
			this.txtSource.ReadOnly = true;
			this.txtSource.Size = new System.Drawing.Size(440, 20);
			this.txtSource.TabIndex = 2;
			//
			//txtDest
			//
			this.txtDest.Location = new System.Drawing.Point(132, 38);
			this.txtDest.Name = "txtDest";
			this.txtDest.ReadOnly = true;
			this.txtDest.Size = new System.Drawing.Size(440, 20);
			this.txtDest.TabIndex = 3;
			//
			//cmdCopy
			//
			this.cmdCopy.Enabled = false;
			this.cmdCopy.Location = new System.Drawing.Point(222, 225);
			this.cmdCopy.Name = "cmdCopy";
			this.cmdCopy.Size = new System.Drawing.Size(141, 35);
			this.cmdCopy.TabIndex = 4;
			this.cmdCopy.Text = "Copia dati";
			this.cmdCopy.UseVisualStyleBackColor = true;
			//
			//StatusStrip1
			//
			this.StatusStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
				this.lblStatus,
				this.progressBar
			});
			this.StatusStrip1.Location = new System.Drawing.Point(0, 266);
			this.StatusStrip1.Name = "StatusStrip1";
			this.StatusStrip1.Size = new System.Drawing.Size(584, 22);
			this.StatusStrip1.SizingGrip = false;
			this.StatusStrip1.TabIndex = 5;
			this.StatusStrip1.Text = "StatusStrip1";
			//
			//lblStatus
			//
			this.lblStatus.Name = "lblStatus";
			this.lblStatus.Size = new System.Drawing.Size(569, 17);
			this.lblStatus.Spring = true;
			//
			//progressBar
			//
			this.progressBar.Name = "progressBar";
			this.progressBar.Size = new System.Drawing.Size(100, 16);
			this.progressBar.Visible = false;
			//
			//lstComuni
			//
			this.lstComuni.CheckOnClick = true;
			this.lstComuni.FormattingEnabled = true;
			this.lstComuni.Location = new System.Drawing.Point(15, 64);
			this.lstComuni.Name = "lstComuni";
			this.lstComuni.Size = new System.Drawing.Size(453, 154);
			this.lstComuni.TabIndex = 6;
			//
			//cmdSelTutti
			//
			this.cmdSelTutti.Location = new System.Drawing.Point(474, 64);
			this.cmdSelTutti.Name = "cmdSelTutti";
			this.cmdSelTutti.Size = new System.Drawing.Size(98, 22);
			this.cmdSelTutti.TabIndex = 7;
			this.cmdSelTutti.Text = "Seleziona tutto";
			this.cmdSelTutti.UseVisualStyleBackColor = true;
			//
			//cmdDeselTutti
			//
			this.cmdDeselTutti.Location = new System.Drawing.Point(474, 92);
			this.cmdDeselTutti.Name = "cmdDeselTutti";
			this.cmdDeselTutti.Size = new System.Drawing.Size(98, 22);
			this.cmdDeselTutti.TabIndex = 8;
			this.cmdDeselTutti.Text = "Deseleziona tutto";
			this.cmdDeselTutti.UseVisualStyleBackColor = true;
			//
			//frmMain
			//
			this.AutoScaleDimensions = new System.Drawing.SizeF(6.0f, 13.0f);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(584, 288);
			this.Controls.Add(this.cmdDeselTutti);
			this.Controls.Add(this.cmdSelTutti);
			this.Controls.Add(this.lstComuni);
			this.Controls.Add(this.StatusStrip1);
			this.Controls.Add(this.cmdCopy);
			this.Controls.Add(this.txtDest);
			this.Controls.Add(this.txtSource);
			this.Controls.Add(this.Label2);
			this.Controls.Add(this.Label1);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "frmMain";
			this.ShowIcon = false;
			this.Text = "Copia dati climatici utente da EC700 ver. <=3.2.1 a EC700 ver. >= 3.3.0";
			this.StatusStrip1.ResumeLayout(false);
			this.StatusStrip1.PerformLayout();
			this.ResumeLayout(false);
			this.PerformLayout();
		}
		
        /// <summary>
        /// Backing fields for the designer controls; the properties below wrap them.
        /// </summary>
        private Label _Label1;
        private Label _Label2;
        private TextBox _txtSource;
        private TextBox _txtDest;
        private Button _cmdCopy;
        private StatusStrip _StatusStrip1;
        private ToolStripStatusLabel _lblStatus;
        private ToolStripProgressBar _progressBar;
        private CheckedListBox _lstComuni;
        private Button _cmdSelTutti;
        private Button _cmdDeselTutti;

        internal virtual Label Label1 {
            get { return _Label1; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set { _Label1 = value; }
        }
        internal virtual Label Label2 {
            get { return _Label2; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set { _Label2 = value; }
        }
        internal virtual TextBox txtSource {
            get { return _txtSource; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set { _txtSource = value; }
        }
        internal virtual TextBox txtDest {
            get { return _txtDest; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set { _txtDest = value; }
        }
        /// <summary>
        /// Assigning a new button through this setter detaches cmdCopy_Click from the old instance
        /// and attaches it to the new one. Because InitializeComponent assigns through the
        /// property, the handler is wired without an explicit subscription.
        /// </summary>
        internal virtual Button cmdCopy {
            get { return _cmdCopy; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set { if (_cmdCopy != null) {
                    _cmdCopy.Click -= cmdCopy_Click;
                }
                _cmdCopy = value;
                if (_cmdCopy != null) {
                    _cmdCopy.Click += cmdCopy_Click;
                } }
        }
        internal virtual StatusStrip StatusStrip1 {
            get { return _StatusStrip1; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set { _StatusStrip1 = value; }
        }
        internal virtual ToolStripStatusLabel lblStatus {
            get { return _lblStatus; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set { _lblStatus = value; }
        }
        internal virtual ToolStripProgressBar progressBar {
            get { return _progressBar; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set { _progressBar = value; }
        }
        internal virtual CheckedListBox lstComuni {
            get { return _lstComuni; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set { _lstComuni = value; }
        }
        /// <summary>
        /// Same detach-and-reattach pattern as cmdCopy, for the select-all handler.
        /// </summary>
        internal virtual Button cmdSelTutti {
            get { return _cmdSelTutti; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set { if (_cmdSelTutti != null) {
                    _cmdSelTutti.Click -= cmdSelTutti_Click;
                }
                _cmdSelTutti = value;
                if (_cmdSelTutti != null) {
                    _cmdSelTutti.Click += cmdSelTutti_Click;
                } }
        }
        /// <summary>
        /// Same pattern again, for the deselect-all handler.
        /// </summary>
        internal virtual Button cmdDeselTutti {
            get { return _cmdDeselTutti; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set { if (_cmdDeselTutti != null) {
                    _cmdDeselTutti.Click -= cmdDeselTutti_Click;
                }
                _cmdDeselTutti = value;
                if (_cmdDeselTutti != null) {
                    _cmdDeselTutti.Click += cmdDeselTutti_Click;
                } }
        }
		#endregion
		
		#region Variabili

	     
        	     
    	
        /// <summary>
        /// Source connection, opened in frmMain_Load and closed only in frmMain_FormClosing.
        /// </summary>
        private System.Data.OleDb.OleDbConnection mobjSourceCnn;
        /// <summary>
        /// Receives the error text from each DaoObj call; the copy routine treats a non-empty value
        /// as a failed statement.
        /// </summary>
        private string mstrErr;
        
        /// <summary>
        /// One bracketed, comma-separated column list per source row, at the same index as its list
        /// box entry.
        /// </summary>
        private List<string> mlstFields;
        /// <summary>
        /// Formatted SQL literals for each row, in the same column order as the matching mlstFields
        /// entry.
        /// </summary>
        private List<string> mlstValues;
        /// <summary>
        /// Row name and province, used in the copy routine to find an existing destination row.
        /// </summary>
        private List<string> mlstComuni;
        private List<string> mlstProvince;
        
		#endregion
		
		#region Form
		
		/// <summary>
		/// Each path is shown in a read-only text box, and cmdCopy_Click reads the destination path
		/// back from txtDest.
		/// </summary>
		private void frmMain_Load(object sender, System.EventArgs e)
		{
			//test di connessione
			string pathSource, pathDest;
			pathSource = EcSystem.AddSlash(EcSystem.IniGetPath("EC700.ini", "ARCHIVIUT", "EC700")) + "UsFile.data";
			pathDest = EcSystem.AddSlash(EcSystem.IniGetPath("EcArch.ini", "ARCHDITTEUT", "")) + "UsClima.sdf";
			txtSource.Text = pathSource;
			txtDest.Text = pathDest;
			
			// A return value other than daoError is taken as an open connection; cmdCopy stays
			// disabled on this path, so no copy can start without a source.
			if (DaoObj.EcDatabase(ref mobjSourceCnn, "Microsoft.ACE.OLEDB.12.0", pathSource, "", "<DB_PASSWORD>", ref mstrErr) ==  DaoObj.eDataErr.daoError) {
				Interaction.MsgBox("Errore apertura archivio sorgente: " + mstrErr, Constants.vbOKOnly, null);
				lblStatus.Text = "Errore apertura archivio sorgente";
				txtSource.Select();
				return;
			}
			
			// Reads the whole Comuni table forward-only so the form can build its in-memory copy
			// of every row.
			System.Data.OleDb.OleDbDataReader objRs = null;
			DaoObj.eDataErr db_ret = DaoObj.EcForwardOnly(ref objRs, "SELECT * FROM Comuni", ref mobjSourceCnn, ref mstrErr);
			// daoEmpty means the query returned no rows; only the default branch enables cmdCopy.
			switch (db_ret) {
                //errore
                case DaoObj.eDataErr.daoError:
                    Interaction.MsgBox("Errore lettura archivio sorgente: " + mstrErr, Constants.vbOKOnly, null);
				    lblStatus.Text = "Errore lettura archivio sorgente";
				    txtSource.Select();
				    break;
                //nessun campo
                case DaoObj.eDataErr.daoEmpty:
                    lblStatus.Text = "Nessun dato presente nell'archivio sorgente";
				    txtSource.Select();
				    break;
                //riportata
                default:
                    string sqlValue = "", sqlField = "";
				    int i;
				    //resetto le variabili
				    lstComuni.Items.Clear();
				    mlstFields.Clear();
				    mlstValues.Clear();
				    // All four lists and the list box get one entry per row in the same iteration,
				    // which keeps index i aligned across them.
				    while (objRs.Read()) {
					    //prendo i campi e i valori dal reader
					    sqlField = "";
					    sqlValue = "";
					    // Column names and values are taken in reader order, so the INSERT built
					    // later pairs each value with its column. With zero fields the loop does
					    // not run and both strings stay empty.
					    for (i = 0; i <= objRs.FieldCount - 1; i++) {
						    sqlField += "[" + objRs.GetName(i) + "], ";
						    sqlValue += DaoObj.SqlFormatField(objRs[i]) + ", ";
					    }
					    // The trailing ", " is removed in two steps. For example "[Comune],
					    // [Provincia], " loses the space and then the comma, giving "[Comune],
					    // [Provincia]".
					    sqlField = sqlField.TrimEnd().TrimEnd(',');
					    sqlValue = sqlValue.TrimEnd().TrimEnd(',');
					    
					    //ricarico le liste di appoggio
					    mlstFields.Add(sqlField);
					    mlstValues.Add(sqlValue);
					    mlstComuni.Add(Conversions.ToString(objRs["Comune"]));
					    mlstProvince.Add(Conversions.ToString(objRs["Provincia"]));
					    
					    //riempio la lista dei comuni
					    lstComuni.Items.Add(Conversions.ToString(objRs["Comune"]) + " (" + Conversions.ToString(objRs["Provincia"]) + ")");
				    }
				    //riporto l'esito
				    lblStatus.Text = "Selezionare i comuni da copiare e premere " + Strings.Chr(34) + "Copia dati" + Strings.Chr(34);
				    // The copy button is enabled only here, after a successful read.
				    cmdCopy.Enabled = true;
				    cmdCopy.Select();
				    break;
            }
			//release stuffz
			object objTemp = objRs;
			DaoObj.EcObjClose(ref objTemp);
		}
		
		/// <summary>
		/// Closes the source connection that was opened in frmMain_Load.
		/// </summary>
		private void frmMain_FormClosing(object sender, System.Windows.Forms.FormClosingEventArgs e)
		{	
			object objTemp = mobjSourceCnn;
			DaoObj.EcObjClose(ref objTemp);
		}
		
		
		/// <summary>
		/// Checks every list box entry, so the next copy covers all source rows.
		/// </summary>
		private void cmdSelTutti_Click(object sender, EventArgs e)
		{
		    //seleziona tutti
			int i;
			for (i = 0; i <= lstComuni.Items.Count - 1; i++) {
				lstComuni.SetItemChecked(i, true);
			}
		}
		
		/// <summary>
		/// Unchecks every list box entry.
		/// </summary>
		private void cmdDeselTutti_Click(object sender, EventArgs e)
		{
			//deseleziona tutti
			int i;
			for (i = 0; i <= lstComuni.Items.Count - 1; i++) {
				lstComuni.SetItemChecked(i, false);
			}
		}
		
		
		/// <summary>
		/// Each checked row runs in its own transaction. A failure stops the loop, but rows already
		/// committed stay in the destination.
		/// </summary>
		private void cmdCopy_Click(object sender, System.EventArgs e)
		{
			System.Data.OleDb.OleDbConnection objDestCnn;
			System.Data.OleDb.OleDbTransaction objTr;
			string strSql;
			bool blnErr;
			bool blnInsert;
			int cntRs;
			int i;
			object objTemp;
			
			objDestCnn = new System.Data.OleDb.OleDbConnection();
			blnErr = false;
			// With nothing checked, the destination is never opened and only the status text
			// changes.
			if (lstComuni.CheckedItems.Count > 0) {
				if (DaoObj.EcDatabase(ref objDestCnn, "Microsoft.SQLSERVER.CE.OLEDB.4.0", txtDest.Text, "", "<DB_PASSWORD>", ref mstrErr) ==  DaoObj.eDataErr.daoError) {
					Interaction.MsgBox("Errore apertura archivio destinazione: " + mstrErr, Constants.vbOKOnly, null);
					lblStatus.Text = "Errore apertura archivio destinazione";
					txtDest.Select();
					objTemp = objDestCnn;
					DaoObj.EcObjClose(ref objTemp);
					return;
				}

				lblStatus.Text = "Copia in corso...";
				for (i = 0; i <= lstComuni.Items.Count - 1; i++) {
					if (lstComuni.GetItemChecked(i)) {
						// Counts destination rows with the same name and province; any count above
						// zero makes the user choose between replacing the row and skipping it.
						cntRs = Conversions.ToInteger(DaoObj.SqlField(objDestCnn, "SELECT COUNT(Comune) FROM Comuni WHERE Comune=" + DaoObj.SqlFormatField(mlstComuni[i], Microsoft.VisualBasic.VariantType.String) + " AND Provincia = " + DaoObj.SqlFormatField(mlstProvince[i], Microsoft.VisualBasic.VariantType.String), 0, Microsoft.VisualBasic.VariantType.Integer));
						// The transaction starts before the replace decision, so every branch must
						// end it: rollback on "No", rollback on a failed statement, or commit
						// after the insert.
						objTr = objDestCnn.BeginTransaction();
						if (cntRs > 0) {
							if (Interaction.MsgBox("Attenzione: il comune di " + Conversions.ToString(lstComuni.Items[i]) + " è già presente nell'archivio destinazione. Si vuole sostituirlo?", MsgBoxStyle.YesNo, null) == MsgBoxResult.Yes) {
								//faccio la delete...
								strSql = "DELETE FROM [Comuni] WHERE Comune=" + DaoObj.SqlFormatField(mlstComuni[i], Microsoft.VisualBasic.VariantType.String) + " AND Provincia = " + DaoObj.SqlFormatField(mlstProvince[i], Microsoft.VisualBasic.VariantType.String);
								// The delete runs inside the same transaction as the insert that
								// follows. If the insert fails, the rollback also restores the
								// deleted row.
								this.mstrErr = DaoObj.EcSqlExec(ref objDestCnn, strSql, 1, objTr);
								if (this.mstrErr.Length > 0) {
									objTr.Rollback();
									Interaction.MsgBox("Errore inserimento dati: " + this.mstrErr, Constants.vbOKOnly, null);
									lblStatus.Text = "Errore inserimento dati";
									objTemp = objDestCnn;
									DaoObj.EcObjClose(ref objTemp);
									return;
								}
								blnInsert = true;
							} else {
								// Skipping keeps the existing destination row; the rollback only
								// ends the unused transaction.
								blnInsert = false;
								objTr.Rollback();
							}
						} else {
							blnInsert = true;
						}
						if (blnInsert) {
							// Reuses the column and value strings built at load time for the same
							// index i.
							strSql = "INSERT INTO [Comuni] (" + mlstFields[i] + ") VALUES (" + mlstValues[i] + ")";
							this.mstrErr = DaoObj.EcSqlExec(ref objDestCnn, strSql, 1, objTr);
							if (this.mstrErr.Length > 0) {
								objTr.Rollback();
								Interaction.MsgBox("Errore inserimento dati: " + this.mstrErr, Constants.vbOKOnly, null);
								lblStatus.Text = "Errore inserimento dati";
								objTemp = objDestCnn;
								DaoObj.EcObjClose(ref objTemp);
								return;
							}
							objTr.Commit();
						}
					}
				}
				// Shows the completion message and then closes the destination connection.
				if (blnErr) {
					lblStatus.Text = "Copia dati completata con errori";
				} else {
					lblStatus.Text = "Copia dati completata correttamente";
				}
				//release
				objTemp = objDestCnn;
				DaoObj.EcObjClose(ref objTemp);
			} else {
				lblStatus.Text = "Attenzione: nessun comune selezionato!";
			}
		}

		#endregion
	}
}
