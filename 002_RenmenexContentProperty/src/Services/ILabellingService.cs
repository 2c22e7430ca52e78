/*
 * Declares label-program reads: either every entry as nested string-keyed, then int-keyed, text
 * dictionaries, or one text by key and language id.
 */
using Renmenex.ContentProperty.Domain.Label;
using System.Collections.Generic;

namespace Renmenex.ContentProperty.Services
{
    public interface ILabellingService
    {
        Dictionary<string, Dictionary<int, string>> GetAllLabelProgram(LabelProgramType type);
        string GetLabelProgram(LabelProgramType type, string key, int langId);
    }
}
