/*
 * Adds two string-to-string maps, refTree and modTree, to the settings, factory and progress of a
 * geometry request.
 */
using PartCompare.Domain.Entities;
using System.Collections.Generic;

namespace PartCompare.Application.Commands
{
    public class CompareAssemblyRequest : BaseGeometryRequest
    {
        public Dictionary<string, string> refTree { get; set; }
        public Dictionary<string, string> modTree { get; set; }

    }
}
