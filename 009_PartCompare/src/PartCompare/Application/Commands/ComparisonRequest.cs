/*
 * Carries what a full comparison needs: a document factory, a legend, settings, a progress
 * reporter and report options. It also holds two string-to-string dictionaries, refTree and
 * modTree.
 */
using PartCompare.Application.Documents;
using PartCompare.Domain.Entities;
using System;
using System.Collections.Generic;

namespace PartCompare.Application.Commands
{
	public class ComparisonRequest : IRequest<ComparisonResult>, IBaseRequest
	{
		public DocumentFactory DocumentFactory { get; set; }

		public ComparisonLegend Legend { get; set; }

		public ComparisonSettings Settings { get; set; }

		public IProgress<CommandProgress> ProgressReporter { get; set; }

		public ReportOptions ReportOptions { get; set; }

		public Dictionary<string, string> refTree { get; set; }

		public Dictionary<string, string> modTree { get; set; }
	}
}
