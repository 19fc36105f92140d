// Stand-in for Internet Explorer's document object model (mshtml: HTMLDocument, IHTMLDocument2,
// IHTMLElement, IHTMLElementCollection), read through HtmlAgilityPack. It holds the page that the
// InternetExplorer stand-in loaded, with only the members FenraLin reads.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using HtmlAgilityPack;

namespace mshtml
{
	public interface IHTMLElement
	{
		/// <summary>The element's rendered text (no tags, entities decoded).</summary>
		string outerText { get; }
		string innerHTML { get; }
	}

	public interface IHTMLElementCollection
	{
		int length { get; }
	}

	public interface IHTMLDocument2
	{
		string url { get; }
	}

	public class HTMLDocument : IHTMLDocument2
	{
		private readonly HtmlAgilityPack.HtmlDocument page = new HtmlAgilityPack.HtmlDocument();

		public HTMLDocument(string url, string html)
		{
			this.url = url;
			page.LoadHtml(html ?? "");
		}

		public string url { get; }

		/// <summary>The html element, or the whole page when it has none.</summary>
		public IHTMLElement documentElement => new Element(page.DocumentNode.Element("html") ?? page.DocumentNode);

		/// <summary>Nothing has the focus in a page that was only loaded, so this is its body.</summary>
		public IHTMLElement activeElement =>
			new Element(page.DocumentNode.Descendants("body").FirstOrDefault() ?? page.DocumentNode);

		public IHTMLElementCollection getElementsByTagName(string tagName) =>
			new ElementCollection(page.DocumentNode.Descendants(tagName.ToLowerInvariant()).ToList());

		private class ElementCollection : IHTMLElementCollection
		{
			private readonly List<HtmlNode> nodes;
			public ElementCollection(List<HtmlNode> nodes) { this.nodes = nodes; }
			public int length => nodes.Count;
		}

		private class Element : IHTMLElement
		{
			private static readonly HashSet<string> Hidden = new HashSet<string> { "head", "script", "style", "title" };
			private static readonly HashSet<string> Blocks = new HashSet<string>
				{ "p", "div", "pre", "table", "tr", "ul", "ol", "li", "h1", "h2", "h3", "h4", "h5", "h6", "form", "hr" };
			private readonly HtmlNode node;

			public Element(HtmlNode node) { this.node = node; }

			public string innerHTML => node.InnerHtml;

			public string outerText
			{
				get
				{
					var text = new StringBuilder();
					Render(node, text);
					return text.ToString().Trim();
				}
			}

			/// <summary>Text as the browser lays it out: a line break for br and after blocks, a tab after cells.</summary>
			private static void Render(HtmlNode n, StringBuilder text)
			{
				if (n.NodeType == HtmlNodeType.Text)
				{
					text.Append(HtmlEntity.DeEntitize(((HtmlTextNode)n).Text));
					return;
				}
				if (n.NodeType != HtmlNodeType.Element && n.NodeType != HtmlNodeType.Document)
					return;
				if (Hidden.Contains(n.Name))
					return;
				if (n.Name == "br")
				{
					text.Append("\r\n");
					return;
				}
				foreach (HtmlNode child in n.ChildNodes)
					Render(child, text);
				if (n.Name == "td" || n.Name == "th")
					text.Append('\t');
				else if (Blocks.Contains(n.Name) && text.Length > 0 && text[text.Length - 1] != '\n')
					text.Append("\r\n");
			}
		}
	}
}
