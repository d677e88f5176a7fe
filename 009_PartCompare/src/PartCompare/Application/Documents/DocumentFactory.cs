/*
 * Creates and reopens Solid Edge part, sheet metal and assembly documents, and wraps each one in
 * the ISEDocument type that matches the DocumentType fixed at construction. CreateDocument opens a
 * template hidden, saves it under a temporary name, then passes that name to LoadDocument.
 * LoadDocument goes through DocumentManager, which looks for an open document first and records
 * any pin. CloseDocument works on the application's document list directly.
 */
using PartCompare.Domain.Entities;
using PartCompare.Domain.Enumerations;
using SolidEdge.Framework.Interop;
using System;
using System.Linq;

namespace PartCompare.Application.Documents
{
    public class DocumentFactory
    {
        /// <summary>
        /// The value is passed to Documents.Open as the open option, the same value DocumentManager
        /// uses for its hidden opens.
        /// </summary>
        private const int OpenHiddenOption = 8;

        private readonly SolidEdge.Framework.Interop.Application _application;
        private readonly DocumentType _documentType;
        /// <summary>
        /// Stays null with the two-argument constructor, and CreateDocument then asks the
        /// application for its default template for the type.
        /// </summary>
        private readonly string _strTemplatePath;

        public DocumentFactory(SolidEdge.Framework.Interop.Application application, DocumentType documentType)
        {
            _application = application;
            _documentType = documentType;
        }

        public DocumentFactory(SolidEdge.Framework.Interop.Application application, DocumentType documentType, string strTemplatePath)
        {
            _application = application;
            _documentType = documentType;
            _strTemplatePath = strTemplatePath;
        }

        /// <summary>
        /// The pinned flag goes on to DocumentManager, which adds one to a per-path count unless
        /// the document was already open when the manager was initialised.
        /// </summary>
        public ISEDocument CreateDocument(bool pinned = false)
        {
            string documentName = string.Empty;
            string templatePath = string.Empty;

            switch (_documentType)
            {
                case DocumentType.PartDocument:
                    documentName = SEPart.GetTmpDocName();
                    if (!String.IsNullOrEmpty(_strTemplatePath))
                    {
                        templatePath = _strTemplatePath;
                    }
                    else
                    {
                        templatePath = _application.GetDefaultTemplatePath(DocumentTypeConstants.igPartDocument);
                    }
                    break;

                case DocumentType.SheetMetalDocument:
                    documentName = SESheetMetal.GetTmpDocName();
                    if (!String.IsNullOrEmpty(_strTemplatePath))
                    {
                        templatePath = _strTemplatePath;
                    }
                    else
                    {
                        templatePath = _application.GetDefaultTemplatePath(DocumentTypeConstants.igSheetMetalDocument);
                    }
                    break;

                case DocumentType.AssemblyDocument:
                    documentName = SEAssembly.GetTmpDocName();
                    if (!String.IsNullOrEmpty(_strTemplatePath))
                    {
                        templatePath = _strTemplatePath;
                    }
                    else
                    {
                        templatePath = _application.GetDefaultTemplatePath(DocumentTypeConstants.igAssemblyDocument);
                    }
                    break;
                // An unsupported type throws here, before any template is opened or saved.
                default:
                    throw new NotSupportedException();
            }

            // Saving the opened template under the temporary name puts a file at documentName.
            // LoadDocument needs that name to match an open document or an existing file, or it
            // gets null back.
            var doc = _application.Documents.Open(templatePath, OpenHiddenOption);
            doc.SaveAs(documentName);
            return LoadDocument(documentName, pinned);
        }

        public ISEDocument LoadDocument(string documentName, bool pinned = false)
        {
            SolidEdgeDocument doc = null;
            try
            {
                doc = DocumentManager.LoadSolidEdgeDocument(documentName, pinned);

                // Null comes back when no open document matches and no file exists at
                // documentName.
                if (doc == null)
                {
                    throw new InvalidOperationException(
                        string.Format("The '{0}' SolidEdge document can not be loaded.", documentName));
                }

                switch (_documentType)
                {
                    case DocumentType.PartDocument:
                        return new SEPart(doc);
                    case DocumentType.SheetMetalDocument:
                        return new SESheetMetal(doc);
                    case DocumentType.AssemblyDocument:
                        return new SEAssembly(doc);
                    default:
                        throw new NotSupportedException();
                }
            }
            finally
            {
                doc = null;
            }
        }

        public void CloseDocument(string documentName, bool saveChanges = false)
        {
            // Matches FullName exactly and closes every match. DocumentManager's pin counts are
            // left unchanged, and unlike its lookups this comparison is case-sensitive and skips
            // PathHelper normalisation.
            foreach (SolidEdgeDocument doc in _application.Documents.OfType<SolidEdgeDocument>())
            {
                if (doc.FullName == documentName)
                    doc.Close(saveChanges);
            }
        }
    }
}
