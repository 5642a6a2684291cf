// Stand-in for the commercial Spire.Doc library (Document and its object tree): only the members
// that ReportGenNet calls, doing the work through NPOI's XWPF. NPOI reads and writes .docx only:
// .doc is read, and .doc and .pdf are written, through LibreOffice; .rtf, .xps and reading .pdf
// throw NotSupportedException.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using NPOI.XWPF.UserModel;
using Spire.Doc.Documents;

namespace Spire.Doc
{
	public enum FileFormat { Doc, Docx, Rtf, Xps, PDF }

	/// <summary>
	/// Options of a PDF output; this stand-in takes none.
	/// </summary>
	public class ToPdfParameterList
	{
	}

	/// <summary>
	/// A node of the document tree. Its children are made when first asked for, and made anew
	/// once the node has changed.
	/// </summary>
	public class DocumentObject
	{
		List<DocumentObject> m_children;

		internal DocumentObject(DocumentObject owner)
		{
			Owner = owner;
		}

		public DocumentObject Owner { get; private set; }

		public DocumentObjectCollection ChildObjects
		{
			get { return new DocumentObjectCollection(this); }
		}

		internal List<DocumentObject> Children
		{
			get { return m_children ?? (m_children = LoadChildren()); }
		}

		internal virtual List<DocumentObject> LoadChildren()
		{
			return new List<DocumentObject>();
		}

		internal virtual void RemoveChild(int index)
		{
			throw new NotSupportedException("Only the runs of a paragraph can be removed.");
		}

		internal void Changed()
		{
			m_children = null;
		}

		/// <summary>
		/// Paragraphs and tables of a body (the document's, a header's, a footer's or a cell's).
		/// </summary>
		internal static List<DocumentObject> BodyChildren(IBody body, DocumentObject owner)
		{
			var children = new List<DocumentObject>();
			foreach (IBodyElement element in body.BodyElements)
			{
				if (element is XWPFParagraph)
					children.Add(new Paragraph((XWPFParagraph)element, owner));
				else if (element is XWPFTable)
					children.Add(new TableObject((XWPFTable)element, owner));
			}
			return children;
		}
	}

	public class DocumentObjectCollection
	{
		readonly DocumentObject m_owner;

		internal DocumentObjectCollection(DocumentObject owner)
		{
			m_owner = owner;
		}

		public int Count
		{
			get { return m_owner.Children.Count; }
		}

		public DocumentObject this[int index]
		{
			get { return m_owner.Children[index]; }
		}

		public void RemoveAt(int index)
		{
			m_owner.RemoveChild(index);
			m_owner.Changed();
		}
	}

	/// <summary>
	/// A .docx document: its children are the body's paragraphs and tables, then one node for each
	/// header and footer.
	/// </summary>
	public class Document : DocumentObject
	{
		XWPFDocument m_document = new XWPFDocument();

		public Document() : base(null)
		{
		}

		public void LoadFromFileInReadMode(string path, FileFormat format)
		{
			if (format != FileFormat.Docx && format != FileFormat.Doc)
				throw new NotSupportedException(string.Format("Reading {0} files ({1}) is not supported: only .docx and .doc are read.", format, path));
			byte[] docx = format == FileFormat.Docx ? File.ReadAllBytes(path)
				: Soffice.Convert("doc", stream => { using (var file = File.OpenRead(path)) file.CopyTo(stream); }, "docx");
			using (var stream = new MemoryStream(docx))
				m_document = new XWPFDocument(stream);
			Changed();
		}

		public void SaveToFile(string path, FileFormat format)
		{
			if (format != FileFormat.Docx && format != FileFormat.Doc && format != FileFormat.PDF)
				throw new NotSupportedException(string.Format("Saving a document as {0} ({1}) is not supported: only .docx, .doc and .pdf are written.", format, path));
			if (format == FileFormat.Docx)
				using (var stream = new FileStream(path, FileMode.Create, FileAccess.Write))
					m_document.Write(stream);
			else
				File.WriteAllBytes(path, Soffice.Convert("docx", m_document.Write, format.ToString().ToLower()));
		}

		public void SaveToFile(string path, ToPdfParameterList parameters)
		{
			SaveToFile(path, FileFormat.PDF);
		}

		public void Close()
		{
			m_document = null;
			Changed();
		}

		internal override List<DocumentObject> LoadChildren()
		{
			if (m_document == null)
				return new List<DocumentObject>();
			List<DocumentObject> children = BodyChildren(m_document, this);
			foreach (IBody part in m_document.HeaderList.Cast<IBody>().Concat(m_document.FooterList))
				children.Add(new BodyObject(part, this));
			return children;
		}
	}

	/// <summary>
	/// A header or footer.
	/// </summary>
	class BodyObject : DocumentObject
	{
		readonly IBody m_body;

		internal BodyObject(IBody body, DocumentObject owner) : base(owner)
		{
			m_body = body;
		}

		internal override List<DocumentObject> LoadChildren()
		{
			return BodyChildren(m_body, this);
		}
	}

	/// <summary>
	/// A table: its children are its rows, whose children are their cells.
	/// </summary>
	class TableObject : DocumentObject
	{
		readonly XWPFTable m_table;

		internal TableObject(XWPFTable table, DocumentObject owner) : base(owner)
		{
			m_table = table;
		}

		internal override List<DocumentObject> LoadChildren()
		{
			var rows = new List<DocumentObject>();
			foreach (XWPFTableRow row in m_table.Rows)
			{
				var rowObject = new DocumentObject(this);
				rowObject.Children.AddRange(row.GetTableCells().Select(cell => new TableCell(cell, rowObject)));
				rows.Add(rowObject);
			}
			return rows;
		}
	}

	/// <summary>
	/// A table cell: its children are its paragraphs and tables.
	/// </summary>
	public class TableCell : DocumentObject
	{
		readonly XWPFTableCell m_cell;

		internal TableCell(XWPFTableCell cell, DocumentObject owner) : base(owner)
		{
			m_cell = cell;
		}

		public CellFormat CellFormat
		{
			get { return new CellFormat(m_cell); }
		}

		internal override List<DocumentObject> LoadChildren()
		{
			return BodyChildren(m_cell, this);
		}
	}

	public class CellFormat
	{
		readonly XWPFTableCell m_cell;

		internal CellFormat(XWPFTableCell cell)
		{
			m_cell = cell;
		}

		/// <summary>
		/// The cell's shading colour.
		/// </summary>
		public Color BackColor
		{
			set { m_cell.SetColor(CharacterFormat.ToHex(value)); }
		}
	}
}
