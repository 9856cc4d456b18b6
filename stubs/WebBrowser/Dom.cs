// The page engine stand-in's document (see WebBrowser.cs): the page as read, with no tree built from it.
// It gives its address, its title, its text as the document element's OuterHTML, and its active
// element: the one with the autofocus attribute, as a browser focuses it on load, with the attributes
// written in the page. Members the WebBrowser control never calls on the browser's paths throw.
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Text.RegularExpressions;
using Mono.WebBrowser.DOM;

#pragma warning disable 0067 // the events of a page nobody draws or scripts never come

namespace Mono.WebKit
{
    public abstract class Node : INode
    {
        INode INode.InsertBefore(INode newChild, INode refChild) => throw new NotSupportedException();
        INode INode.ReplaceChild(INode newChild, INode oldChild) => throw new NotSupportedException();
        INode INode.RemoveChild(INode child) => throw new NotSupportedException();
        INode INode.AppendChild(INode child) => throw new NotSupportedException();
        void INode.FireEvent(string eventName) => throw new NotSupportedException();
        void INode.AttachEventHandler(string eventName, EventHandler handler) => throw new NotSupportedException();
        void INode.DetachEventHandler(string eventName, EventHandler handler) => throw new NotSupportedException();
        void INode.AttachEventHandler(string eventName, Delegate handler) => throw new NotSupportedException();
        void INode.DetachEventHandler(string eventName, Delegate handler) => throw new NotSupportedException();
        IAttributeCollection INode.Attributes => throw new NotSupportedException();
        INodeList INode.ChildNodes => throw new NotSupportedException();
        INode INode.FirstChild => throw new NotSupportedException();
        INode INode.LastChild => throw new NotSupportedException();
        string INode.LocalName => throw new NotSupportedException();
        INode INode.Next => throw new NotSupportedException();
        IDocument INode.Owner => throw new NotSupportedException();
        INode INode.Parent => throw new NotSupportedException();
        INode INode.Previous => throw new NotSupportedException();
        NodeType INode.Type => throw new NotSupportedException();
        string INode.Value { get => throw new NotSupportedException(); set => throw new NotSupportedException(); }
        IntPtr INode.AccessibleObject => throw new NotSupportedException();
        public event NodeEventHandler Click, DoubleClick, KeyDown, KeyPress, KeyUp, MouseDown, MouseEnter, MouseLeave, MouseMove, MouseOver, MouseUp, OnFocus, OnBlur;
    }

    public class Document : Node, IDocument
    {
        readonly Element page, active;

        public Document(string url, string text)
        {
            Url = url;
            Title = WebUtility.HtmlDecode(Regex.Match(text, "<title[^>]*>(.*?)</title>", RegexOptions.IgnoreCase | RegexOptions.Singleline).Groups[1].Value.Trim());
            page = new Element("html", text);
            Match focused = Regex.Match(text, @"<(\w+)\s[^>]*\bautofocus\b[^>]*>", RegexOptions.IgnoreCase);
            if (focused.Success) active = new Element(focused.Groups[1].Value, focused.Value);
        }

        public string Url { get; }
        public string Title { get; set; }
        public IElement DocumentElement => page;
        public IElement Active => active;

        public IAttribute CreateAttribute(string name) => throw new NotSupportedException();
        public IElement CreateElement(string tagName) => throw new NotSupportedException();
        public IElement GetElementById(string id) => throw new NotSupportedException();
        public IElement GetElement(int x, int y) => throw new NotSupportedException();
        public IElementCollection GetElementsByTagName(string id) => throw new NotSupportedException();
        public void Write(string text) => throw new NotSupportedException();
        public string InvokeScript(string script) => throw new NotSupportedException();
        public string ActiveLinkColor { get => throw new NotSupportedException(); set => throw new NotSupportedException(); }
        public IElementCollection Anchors => throw new NotSupportedException();
        public IElementCollection Applets => throw new NotSupportedException();
        public string Background { get => throw new NotSupportedException(); set => throw new NotSupportedException(); }
        public string BackColor { get => throw new NotSupportedException(); set => throw new NotSupportedException(); }
        public IElement Body => throw new NotSupportedException();
        public string Charset { get => throw new NotSupportedException(); set => throw new NotSupportedException(); }
        public string Cookie { get => throw new NotSupportedException(); set => throw new NotSupportedException(); }
        public IDocumentType DocType => throw new NotSupportedException();
        public string Domain => throw new NotSupportedException();
        public string ForeColor { get => throw new NotSupportedException(); set => throw new NotSupportedException(); }
        public IElementCollection Forms => throw new NotSupportedException();
        public IElementCollection Images => throw new NotSupportedException();
        public IDOMImplementation Implementation => throw new NotSupportedException();
        public string LinkColor { get => throw new NotSupportedException(); set => throw new NotSupportedException(); }
        public IElementCollection Links => throw new NotSupportedException();
        public IStylesheetList Stylesheets => throw new NotSupportedException();
        public string VisitedLinkColor { get => throw new NotSupportedException(); set => throw new NotSupportedException(); }
        public IWindow Window => throw new NotSupportedException();
        public event EventHandler LoadStopped;
    }

    // An element as the page writes it: its tag, the attributes in its start tag, its text
    public class Element : Node, IElement
    {
        readonly Dictionary<string, string> attributes = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);

        public Element(string tagName, string outerHTML)
        {
            TagName = tagName;
            OuterHTML = outerHTML;
            string startTag = Regex.Match(outerHTML, @"^<\w+([^>]*)>").Groups[1].Value;
            foreach (Match attribute in Regex.Matches(startTag, @"([\w-]+)(?:\s*=\s*(?:""([^""]*)""|'([^']*)'|([^\s""'>]+)))?"))
                attributes[attribute.Groups[1].Value] = WebUtility.HtmlDecode(attribute.Groups[2].Value + attribute.Groups[3].Value + attribute.Groups[4].Value);
        }

        public string TagName { get; }
        public string OuterHTML { get; set; }

        // An attribute the element does not have reads as ""
        public string GetAttribute(string name) => attributes.TryGetValue(name, out string value) ? value : "";
        public void SetAttribute(string name, string value) => attributes[name] = value;

        public IElement AppendChild(IElement child) => throw new NotSupportedException();
        public void Blur() => throw new NotSupportedException();
        public void Focus() => throw new NotSupportedException();
        public bool HasAttribute(string name) => throw new NotSupportedException();
        public IElementCollection GetElementsByTagName(string id) => throw new NotSupportedException();
        public void ScrollIntoView(bool alignWithTop) => throw new NotSupportedException();
        public IElementCollection All => throw new NotSupportedException();
        public IElementCollection Children => throw new NotSupportedException();
        public int ClientWidth => throw new NotSupportedException();
        public int ClientHeight => throw new NotSupportedException();
        public int ScrollHeight => throw new NotSupportedException();
        public int ScrollWidth => throw new NotSupportedException();
        public int ScrollLeft { get => throw new NotSupportedException(); set => throw new NotSupportedException(); }
        public int ScrollTop { get => throw new NotSupportedException(); set => throw new NotSupportedException(); }
        public int OffsetHeight => throw new NotSupportedException();
        public int OffsetWidth => throw new NotSupportedException();
        public int OffsetLeft => throw new NotSupportedException();
        public int OffsetTop => throw new NotSupportedException();
        public IElement OffsetParent => throw new NotSupportedException();
        public string InnerText { get => throw new NotSupportedException(); set => throw new NotSupportedException(); }
        public string InnerHTML { get => throw new NotSupportedException(); set => throw new NotSupportedException(); }
        public string OuterText { get => throw new NotSupportedException(); set => throw new NotSupportedException(); }
        public string Style { get => throw new NotSupportedException(); set => throw new NotSupportedException(); }
        public int TabIndex { get => throw new NotSupportedException(); set => throw new NotSupportedException(); }
        public bool Disabled { get => throw new NotSupportedException(); set => throw new NotSupportedException(); }
        public Stream ContentStream => throw new NotSupportedException();
    }
}
