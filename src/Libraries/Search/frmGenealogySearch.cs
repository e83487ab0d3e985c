/*
 * A tree dialog for picking a genealogy. On Load it reads every GENEALOGY row, builds one node per
 * GENO_KEY, and hangs each node under its parent. A node can be chosen only if it carries its
 * DataRow in Tag, and iSource decides which nodes get one. OK is enabled only while such a node is
 * selected, and its click copies the row's key and string into the two result properties.
 */
#region |Using directives|

using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using Shared;

#endregion

namespace Search
{
    /// <summary>
    /// The genealogy (document type) tree from GENEALOGY, each node under its PARENT_GENO_KEY. With iSource 1
    /// (a correspondence) only the correspondence genealogies (DP_LEVEL_DOC.GENO_CORRES = 1) can be chosen;
    /// the others show greyed as their ancestors. After OK: SelectedGenealogyID and sSelectedGenoString.
    /// </summary>
    public class frmGenealogySearch : Form
    {
        #region |Class level variables|

        /// <summary>
        /// Runs the Load query and receives error reports.
        /// </summary>
        Tools oTools;
        TreeView tvGenealogy = new TreeView();
        Button btnOK = new Button();
        Button btnCancel = new Button();

        #endregion

        #region |Constructor|

        public frmGenealogySearch(ref Tools roTools)
        {
            oTools = roTools;
            Text = "Select Genealogy";
            Size = new Size(420, 460);
            StartPosition = FormStartPosition.CenterParent;
            MinimizeBox = MaximizeBox = false;
            ShowInTaskbar = false;

            tvGenealogy.Name = "tvGenealogy";
            tvGenealogy.HideSelection = false;
            tvGenealogy.SetBounds(8, 8, 388, 372);
            tvGenealogy.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            // Greyed nodes have no Tag, so selecting one disables OK again.
            tvGenealogy.AfterSelect += delegate { btnOK.Enabled = tvGenealogy.SelectedNode != null && tvGenealogy.SelectedNode.Tag != null; };
            // A double-click acts as OK only on a node that can be chosen.
            tvGenealogy.NodeMouseDoubleClick += delegate { if (btnOK.Enabled) btnOK.PerformClick(); };

            btnOK.Name = "btnOK";
            btnOK.Text = "OK";
            btnOK.Enabled = false;
            btnOK.SetBounds(240, 390, 75, 25);
            btnOK.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            btnOK.Click += new EventHandler(btnOK_Click);
            btnCancel.Name = "btnCancel";
            btnCancel.Text = "Cancel";
            btnCancel.DialogResult = DialogResult.Cancel;
            btnCancel.SetBounds(321, 390, 75, 25);
            btnCancel.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;

            Controls.AddRange(new Control[] { tvGenealogy, btnOK, btnCancel });
            AcceptButton = btnOK;
            CancelButton = btnCancel;
            // The tree is built on Load, not in the constructor, so a caller must set iSource
            // before showing the form.
            Load += new EventHandler(frmGenealogySearch_Load);
        }

        #endregion

        #region |Properties|

        /// <summary>1 = choosing the genealogy of a correspondence.</summary>
        public int iSource { get; set; }

        /// <summary>The chosen GENO_KEY; 0 when nothing was chosen.</summary>
        public int SelectedGenealogyID { get; private set; }

        /// <summary>The chosen GENEALOGY_STRING.</summary>
        public string sSelectedGenoString { get; private set; } = string.Empty;

        #endregion

        #region |Methods|

        void frmGenealogySearch_Load(object sender, EventArgs e)
        {
            DataSet oDs = null;
            string sErr = string.Empty;
            try
            {
                // The LEFT JOIN with COALESCE treats a genealogy that has no DP_LEVEL_DOC row as
                // not a correspondence genealogy (0).
                if (oTools.Query("SELECT G.GENO_KEY, G.GENEALOGY_STRING, G.PARENT_GENO_KEY, COALESCE(D.GENO_CORRES, 0) AS GENO_CORRES " +
                                 "FROM GENEALOGY G LEFT JOIN DP_LEVEL_DOC D ON D.GENO_KEY = G.GENO_KEY ORDER BY G.GENEALOGY_STRING",
                                 new object[0], ref oDs, ref sErr) != 1)
                    throw new Exception(sErr);
                // Every node is created first, keyed by GENO_KEY, so the second pass can attach a
                // child even when its parent sorts after it by GENEALOGY_STRING.
                Dictionary<int, TreeNode> lstNodes = new Dictionary<int, TreeNode>();
                foreach (DataRow oRow in oDs.Tables[0].Rows)
                {
                    TreeNode oNode = new TreeNode(oRow["GENEALOGY_STRING"].ToString());
                    // When iSource is 1, a node whose GENO_CORRES is not 1 is shown grey and left
                    // without a Tag. Its children can still be chosen beneath it.
                    if (iSource == 1 && Convert.ToInt32(oRow["GENO_CORRES"]) != 1)
                        oNode.ForeColor = SystemColors.GrayText;
                    else
                        oNode.Tag = oRow;
                    lstNodes[Convert.ToInt32(oRow["GENO_KEY"])] = oNode;
                }
                // Redraw is suspended while nodes are added and expanded, and EndUpdate repaints
                // once.
                tvGenealogy.BeginUpdate();
                foreach (DataRow oRow in oDs.Tables[0].Rows)
                {
                    TreeNode oNode = lstNodes[Convert.ToInt32(oRow["GENO_KEY"])];
                    TreeNode oParent;
                    // A node becomes a root when its parent key is null, names no loaded row, or
                    // points to itself. For example, a row with GENO_KEY 5 and PARENT_GENO_KEY 5
                    // goes to the top level.
                    if (oRow["PARENT_GENO_KEY"] != DBNull.Value && lstNodes.TryGetValue(Convert.ToInt32(oRow["PARENT_GENO_KEY"]), out oParent) && oParent != oNode)
                        oParent.Nodes.Add(oNode);
                    else
                        tvGenealogy.Nodes.Add(oNode);
                }
                tvGenealogy.ExpandAll();
                tvGenealogy.EndUpdate();
            }
            catch (Exception ex)
            {
                // Failures in the logger are swallowed so the warning below still shows. The form
                // stays open with whatever nodes were added.
                try { oTools.ErrorLog(ex.ToString(), ex.Message, "frmGenealogySearch_Load", Name, "Search"); }
                catch { }
                MessageBox.Show(ex.Message, oTools.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        void btnOK_Click(object sender, EventArgs e)
        {
            // OK is enabled only while the selected node has a Tag, so here the Tag is that node's
            // DataRow.
            DataRow oRow = (DataRow)tvGenealogy.SelectedNode.Tag;
            // After Cancel these stay at 0 and empty.
            SelectedGenealogyID = Convert.ToInt32(oRow["GENO_KEY"]);
            sSelectedGenoString = oRow["GENEALOGY_STRING"].ToString();
            DialogResult = DialogResult.OK;
        }

        #endregion
    }
}
