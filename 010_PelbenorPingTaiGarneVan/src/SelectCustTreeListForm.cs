/*
 * Lets the user pick customer groups from a checkable tree and returns their IDs. On load,
 * InitTreeCust reads every group row of type 1001, and AddCustTree builds the tree recursively
 * from FParentID links, pre-checking nodes whose FID is in LastCustTreeIDList. Checking a node by
 * mouse or keyboard spreads that state to its descendants and, when checking, up to its ancestors.
 * The select button gathers the checked FIDs into CustTreeIDList and closes with OK only if at
 * least one is checked.
 */
using System.Collections.Generic;  
using System.Windows.Forms;
using Pelbenor.PingTai.SyroDor;
using Pelbenor.PingTai.PelbeNorPublicEnum;
using System.Data;


namespace Pelbenor.PingTai.GarneVan
{
    public partial class SelectCustTreeListForm : Form
    {
        /// <summary>
        /// These must match the names given to Util.AddButton, because toolStrip1_ItemClicked
        /// dispatches on ClickedItem.Name.
        /// </summary>
        private const string SELECT = "select";
        private const string SELALL = "SelAll";
        private const string SEARCH = "Search";
        private const string CLEARALL = "ClearAll";
        private const string EXIT = "exit";
        #region 属性
        //当前所选客户组的代码集合。 键=cust.id,值=0
        public Dictionary<int, int> CustTreeIDList = new Dictionary<int, int>();
        /// <summary>
        /// Set by the caller before the form loads. AddCustTree checks the nodes whose FID is a key
        /// here, and a null value pre-checks nothing.
        /// </summary>
        public Dictionary<int, int> LastCustTreeIDList = new Dictionary<int, int>();//上次选择的客户组IDList
        #endregion
        #region 构造方法
        public SelectCustTreeListForm()
        {
            InitializeComponent();
            // Assigned before the buttons are added so the image keys passed below can be looked
            // up in imageList1.
            this.toolStrip1.ImageList = this.imageList1;
            Util.AddButton(this.toolStrip1, "选择", SELECT,
                PelbeNorEnum.PelbeNorStripButton.Text,
                "", "execute.bmp");
            Util.AddSeperator(this.toolStrip1);
            Util.AddButton(this.toolStrip1, "全选", SELALL,
                PelbeNorEnum.PelbeNorStripButton.Text,
                "", "select all.bmp");
            Util.AddButton(this.toolStrip1, "全清", CLEARALL,
                PelbeNorEnum.PelbeNorStripButton.Text,
                "", "undo.bmp");
            Util.AddSeperator(this.toolStrip1);
            Util.AddButton(this.toolStrip1, "退出", EXIT,
                PelbeNorEnum.PelbeNorStripButton.Text,
                "", "exit.bmp");

        }
        #endregion
        #region 事件方法
        //客户树初始化。
        private void InitTreeCust()
        {
            string sql = string.Format("select * from tgroup where ftype = 1001 order by FNo");
            DataTable dt = BaseFunctonWrapper.GetDataTable(sql);
            // Rows whose FParentID is 0 become the root nodes.
            AddCustTree(tvwCust.Nodes, dt, 0);
        }
        private void tvwCust_BeforeExpand(object sender, TreeViewCancelEventArgs e)
        {
        }
        //添加客户节点树。
        private void AddCustTree(TreeNodeCollection parentNodes, DataTable table, int parentID)
        {
            // Picks the children of parentID, ordered by FNo. For example, 0 yields the top-level
            // groups, and each recursion passes the row's FID on as the next parent, so a row is
            // shown only if its parent chain reaches 0.
            DataRow[] rows = table.Select(string.Format("FParentID = {0}", parentID), "FNo");
            if (rows.Length > 0)
            {
                foreach (DataRow row in rows)
                {
                    int id = Util.ToInt(row["FID"]);
                    TreeNode node = new TreeNode(
                        string.Format("{0}({1})", row["FNo"], row["FName"]));
                    // AddCheckedNodes later reads FID back from this row.
                    node.Tag = row;
                    parentNodes.Add(node);
                    if (this.LastCustTreeIDList != null && 
                        this.LastCustTreeIDList.ContainsKey(Util.ToInt(row["FID"])))
                    {
                        // A checked state set in code raises AfterCheck with Action Unknown, so
                        // the cascade in tvwCust_AfterCheck does not run while the tree is built.
                        node.Checked = true;
                    }
                    AddCustTree(node.Nodes, table, id);
                }
            }
        }
        //引发工具条按钮的Click 事件。
        private void toolStrip1_ItemClicked(object sender, ToolStripItemClickedEventArgs e)
        {
            if (e.ClickedItem.Name == SELECT)
            {
                // Cleared first, so a second press does not make Dictionary.Add throw on a key
                // already present.
                this.CustTreeIDList.Clear();
                AddCheckedNodes(this.tvwCust.Nodes);
                // With nothing checked, the form stays open and reports no result.
                if (this.CustTreeIDList.Count > 0)
                {
                    this.DialogResult = DialogResult.OK;
                    this.Close();
                }

            }
            else if (e.ClickedItem.Name == SELALL)
            {
                DoSelectAll();
            }
            else if (e.ClickedItem.Name == CLEARALL)
            {
                DoClearAll();
            }
            else if (e.ClickedItem.Name == EXIT)
            {
                this.Close();
            }
        }
        //增加选中节点。
        private void AddCheckedNodes(TreeNodeCollection treeNodeCollection)
        {
            foreach (TreeNode node in treeNodeCollection)
            {
                // A node without a DataRow tag is skipped together with its whole subtree.
                if (node.Tag is DataRow)
                {
                    if (node.Checked)
                    {
                        this.CustTreeIDList.Add(Util.ToInt((node.Tag as DataRow)["FID"]), 0);
                    }

                    if (node.Nodes.Count > 0)
                    {
                        AddCheckedNodes(node.Nodes);
                    }
                }
            }
        }
        //清空所有客户树。
        private void DoClearAll()
        {
            SelectNodes(this.tvwCust.Nodes, false);
        }
        //选择节点。
        private void SelectNodes(TreeNodeCollection nodes, bool check)
        {
            foreach (TreeNode node in nodes)
            {
                // Only nodes that differ are changed, which avoids raising AfterCheck for nodes
                // already in the target state.
                if (node.Checked != check)
                {
                    node.Checked = check;
                }
                if (node.Nodes.Count > 0)
                {
                    SelectNodes(node.Nodes, check);
                }
            }
        }
        //全选所有客户树。
        private void DoSelectAll()
        {

            SelectNodes(this.tvwCust.Nodes, true);
        }
        //客户树选中后发生事件。
        private void tvwCust_AfterCheck(object sender, TreeViewEventArgs e)
        {
            // Only user actions are handled. The Checked changes made by SelectNodes and
            // SelectParentNodes arrive with Action Unknown and do not re-enter this cascade.
            if (e.Action == TreeViewAction.ByKeyboard || e.Action == TreeViewAction.ByMouse)
            {
                SelectNodes(e.Node.Nodes, e.Node.Checked);
                // Unchecking a node leaves its ancestors checked.
                if (e.Node.Checked)
                {
                    SelectParentNodes(e.Node.Parent);
                }
            }
        }
        //选择父节点。
        private void SelectParentNodes(TreeNode treeNode)
        {
            // Climbs from the given node to the root, checking each unchecked ancestor along the
            // way.
            if (treeNode != null)
            {
                if (!treeNode.Checked)
                {
                    treeNode.Checked = true;
                }
                if (treeNode.Parent != null)
                {
                    SelectParentNodes(treeNode.Parent);
                }
            }
        }
        private void SelectCustTreeListForm_Load(object sender, System.EventArgs e)
        {
            InitTreeCust();
        }
        #endregion
    }
}
