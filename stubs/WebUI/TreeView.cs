// Stand-in for the outside tree and toolbar controls (Microsoft.Web.UI.WebControls), which can't be
// had here. The tree renders its nodes as nested lists of links; an expanded node shows its children.
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Microsoft.Web.UI.WebControls
{
	public class TreeView : WebControl
	{
		public TreeView() : base(HtmlTextWriterTag.Div)
		{
			Nodes = new TreeNodeCollection();
			TreeNodeTypes = new List<TreeNodeType>();
		}

		public TreeNodeCollection Nodes { get; private set; }
		public List<TreeNodeType> TreeNodeTypes { get; private set; }
		public int ExpandLevel { get; set; }
		public bool SelectExpands { get; set; }

		protected override void RenderContents(HtmlTextWriter writer)
		{
			RenderNodes(Nodes, writer);
		}

		private static void RenderNodes(TreeNodeCollection nodes, HtmlTextWriter writer)
		{
			if (nodes.Count == 0)
				return;
			writer.Write("<ul>");
			foreach (TreeNode node in nodes)
			{
				writer.Write("<li><a href=\"" + HttpUtility.HtmlAttributeEncode(node.NavigateUrl) + "\" target=\"" + node.Target
					+ "\" style=\"" + node.DefaultStyle + "\">" + node.Text + "</a>");
				if (node.Expanded)
					RenderNodes(node.Nodes, writer);
				writer.Write("</li>");
			}
			writer.Write("</ul>");
		}
	}

	public class TreeNode
	{
		public TreeNode()
		{
			Nodes = new TreeNodeCollection();
		}

		public string ID { get; set; }
		public string Text { get; set; }
		public string NavigateUrl { get; set; }
		public string Target { get; set; }
		public CssCollection DefaultStyle { get; set; }
		public CssCollection SelectedStyle { get; set; }
		public bool Expanded { get; set; }
		public ExpandableValue Expandable { get; set; }
		public TreeNodeCollection Nodes { get; private set; }
		internal TreeNodeCollection Collection { get; set; }

		/// <summary>Takes the node out of the collection that holds it, if any.</summary>
		public void Remove()
		{
			if (Collection != null)
				Collection.Remove(this);
		}

		/// <summary>A deep copy, held by no collection.</summary>
		public object Clone()
		{
			var copy = (TreeNode)MemberwiseClone();
			copy.Collection = null;
			copy.Nodes = new TreeNodeCollection();
			foreach (TreeNode child in Nodes)
				copy.Nodes.Add((TreeNode)child.Clone());
			return copy;
		}
	}

	public class TreeNodeCollection : Collection<TreeNode>
	{
		protected override void InsertItem(int index, TreeNode node)
		{
			node.Collection = this;
			base.InsertItem(index, node);
		}

		protected override void RemoveItem(int index)
		{
			this[index].Collection = null;
			base.RemoveItem(index);
		}
	}

	public class TreeNodeType { }

	public class CssCollection
	{
		private readonly string css;

		private CssCollection(string css)
		{
			this.css = css;
		}

		public static CssCollection FromString(string css)
		{
			return new CssCollection(css);
		}

		/// <summary>The style as given, for a style attribute.</summary>
		public override string ToString()
		{
			return css;
		}
	}

	public enum ExpandableValue { Always, CheckOnce }

	/// <summary>McmsHeader declares a field of this type and calls nothing on it.</summary>
	public class Toolbar : WebControl { }
}
