// Stand-in for the content server's publishing API (Microsoft.ContentManagement.Publishing), which
// can't be had here. The content is one repository file, named by the setting CMS_REPOSITORY: XML
// whose root element is the root channel. <channel> and <posting> elements nest below it, each with
// a name and an optional displayName, <property name value> elements for custom properties, and on
// postings a template (the page that serves them) and <placeholder name> elements with the content.
// A request's posting is named by its query-string value "posting", a path such as
// /Channels/News/Launch; without one, the root channel's posting named "default" is current.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Security.Cryptography;
using System.Text;
using System.Web;
using System.Xml;

namespace Microsoft.ContentManagement.Publishing
{
	public class CmsHttpContext
	{
		private readonly XmlDocument document = new XmlDocument();
		private readonly Dictionary<XmlElement, HierarchyItem> items = new Dictionary<XmlElement, HierarchyItem>();
		private readonly string repositoryFile = Environment.GetEnvironmentVariable("CMS_REPOSITORY");

		private CmsHttpContext()
		{
			document.Load(repositoryFile);
			Searches = new Searches(this);
			RootChannel = (Channel)Item(document.DocumentElement);
			Posting = Searches.GetByPath(HttpContext.Current.Request.QueryString["posting"]) as Posting
				?? RootChannel.Item("posting", "default") as Posting;
			Channel = Posting == null ? RootChannel : Posting.Parent;
		}

		/// <summary>One context a request, so that each channel and posting is one object within it.</summary>
		public static CmsHttpContext Current
		{
			get
			{
				var requestItems = HttpContext.Current.Items;
				return (CmsHttpContext)(requestItems["CmsHttpContext"] ?? (requestItems["CmsHttpContext"] = new CmsHttpContext()));
			}
		}

		public Channel RootChannel { get; private set; }
		public Channel Channel { get; private set; }
		public Posting Posting { get; private set; }
		public Searches Searches { get; private set; }

		internal HierarchyItem Item(XmlElement element)
		{
			HierarchyItem item;
			if (element == null)
				return null;
			if (!items.TryGetValue(element, out item))
				items[element] = item = element.Name == "channel" ? (HierarchyItem)new Channel(this, element) : new Posting(this, element);
			return item;
		}

		internal void Save()
		{
			document.Save(repositoryFile);
		}
	}

	public class Searches
	{
		private readonly CmsHttpContext context;

		internal Searches(CmsHttpContext context)
		{
			this.context = context;
		}

		/// <summary>The channel or posting at a path such as /Channels/News; null where nothing is.</summary>
		public HierarchyItem GetByPath(string path)
		{
			string[] names = (path ?? "").Split(new[] { '/' }, StringSplitOptions.RemoveEmptyEntries);
			HierarchyItem item = names.Length > 0 && names[0] == context.RootChannel.Name ? context.RootChannel : null;
			for (int i = 1; i < names.Length && item != null; i++)
				item = item.Item(null, names[i]);
			return item;
		}
	}

	public abstract class HierarchyItem
	{
		internal readonly CmsHttpContext Context;
		internal readonly XmlElement Element;

		internal HierarchyItem(CmsHttpContext context, XmlElement element)
		{
			Context = context;
			Element = element;
		}

		public string Name { get { return Element.GetAttribute("name"); } }

		public string DisplayName
		{
			get { return Element.HasAttribute("displayName") ? Element.GetAttribute("displayName") : Name; }
		}

		public Channel Parent { get { return (Channel)Context.Item(Element.ParentNode as XmlElement); } }

		public string Path { get { return (Parent == null ? "" : Parent.Path) + "/" + Name; } }

		public string Guid
		{
			get { return new Guid(MD5.Create().ComputeHash(Encoding.UTF8.GetBytes(Path))).ToString("B").ToUpper(); }
		}

		public abstract string Url { get; }

		public CustomPropertyCollection CustomProperties { get { return new CustomPropertyCollection(this); } }

		public bool IsDescendantOf(string path)
		{
			return Path.StartsWith(path + "/");
		}

		public bool IsDescendantOf(Channel channel)
		{
			return IsDescendantOf(channel.Path);
		}

		/// <summary>The child element of that kind (any kind where null) and name.</summary>
		internal XmlElement Child(string kind, string name)
		{
			foreach (XmlNode node in Element.ChildNodes)
				if (node is XmlElement && (kind == null || node.Name == kind) && ((XmlElement)node).GetAttribute("name") == name)
					return (XmlElement)node;
			return null;
		}

		internal HierarchyItem Item(string kind, string name)
		{
			XmlElement element = Child(kind, name);
			return element != null && element.Name != "property" && element.Name != "placeholder" ? Context.Item(element) : null;
		}

		internal IList<T> Items<T>(string kind) where T : HierarchyItem
		{
			var list = new List<T>();
			foreach (XmlNode node in Element.SelectNodes(kind))
				list.Add((T)Context.Item((XmlElement)node));
			return list;
		}
	}

	public class Channel : HierarchyItem
	{
		internal Channel(CmsHttpContext context, XmlElement element) : base(context, element) { }

		public ChannelCollection Channels { get { return new ChannelCollection(Items<Channel>("channel")); } }

		public PostingCollection Postings { get { return new PostingCollection(Items<Posting>("posting")); } }

		/// <summary>A channel opens its posting named "default".</summary>
		public override string Url
		{
			get
			{
				HierarchyItem defaultPosting = Item("posting", "default");
				return defaultPosting == null ? Path : defaultPosting.Url;
			}
		}
	}

	public class Posting : HierarchyItem
	{
		internal Posting(CmsHttpContext context, XmlElement element) : base(context, element) { }

		/// <summary>The posting's template page, with the posting named in the query string.</summary>
		public override string Url
		{
			get { return Element.GetAttribute("template") + "?posting=" + HttpUtility.UrlEncode(Path); }
		}

		public PlaceholderCollection Placeholders { get { return new PlaceholderCollection(this); } }
	}

	public class ChannelCollection : ReadOnlyCollection<Channel>
	{
		internal ChannelCollection(IList<Channel> channels) : base(channels) { }
	}

	public class PostingCollection : ReadOnlyCollection<Posting>
	{
		internal PostingCollection(IList<Posting> postings) : base(postings) { }
	}

	public class CustomProperty
	{
		internal CustomProperty(XmlElement element)
		{
			Value = element.GetAttribute("value");
		}

		public string Value { get; private set; }
	}

	public class CustomPropertyCollection
	{
		private readonly HierarchyItem owner;

		internal CustomPropertyCollection(HierarchyItem owner)
		{
			this.owner = owner;
		}

		/// <summary>null where the item has no property of that name.</summary>
		public CustomProperty this[string name]
		{
			get
			{
				XmlElement element = owner.Child("property", name);
				return element == null ? null : new CustomProperty(element);
			}
		}
	}

	public abstract class Placeholder
	{
		private readonly HierarchyItem owner;
		private readonly XmlElement element;

		internal Placeholder(HierarchyItem owner, XmlElement element)
		{
			this.owner = owner;
			this.element = element;
		}

		/// <summary>Setting it writes the repository file.</summary>
		internal string Content
		{
			get { return element.InnerText; }
			set
			{
				element.InnerText = value;
				owner.Context.Save();
			}
		}
	}

	public class PlaceholderCollection
	{
		private readonly Posting owner;

		internal PlaceholderCollection(Posting owner)
		{
			this.owner = owner;
		}

		/// <summary>null where the posting has no placeholder of that name.</summary>
		public Placeholder this[string name]
		{
			get
			{
				XmlElement element = owner.Child("placeholder", name);
				return element == null ? null : new Extensions.Placeholders.XmlPlaceholder(owner, element);
			}
		}
	}
}

namespace Microsoft.ContentManagement.Publishing.Extensions.Placeholders
{
	public class XmlPlaceholder : Placeholder
	{
		internal XmlPlaceholder(HierarchyItem owner, XmlElement element) : base(owner, element) { }

		public string XmlAsString
		{
			get { return Content; }
			set { Content = value; }
		}
	}
}
