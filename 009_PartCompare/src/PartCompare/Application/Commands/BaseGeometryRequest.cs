/*
 * Bundles the comparison settings, document factory and progress reporter shared by geometry
 * requests, which are answered with a ComparisonResult.
 */
using PartCompare.Application.Documents;
using PartCompare.Domain.Entities;
using System;

namespace PartCompare.Application.Commands
{
    public class BaseGeometryRequest : IRequest<ComparisonResult>
    {
        public ComparisonSettings Settings { get; set; }
        public DocumentFactory Factory { get; set; }
        public IProgress<CommandProgress> ProgressNotifier { get; set; }
    }
}
