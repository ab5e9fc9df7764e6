/*
 * Extension methods that add files and search criteria to RestSharp requests. Field criteria
 * become indexed query keys, and each method returns whether, or how many, it added.
 */
using DRARODOR.Common.Mappings;
using DRARODOR.GarnoDor.WebApi.Models;
using RestSharp;
using System.Collections.Generic;
using System.IO;

public static class RestSharpParameterExtensions
{
    /// <summary>
    /// A physical file is attached by its path, and any other non-null definition through its
    /// OpenRead factory and name. Null adds nothing and returns false.
    /// </summary>
    public static bool AddFile(this RestRequest req, string name, IUploadFileDef file)
    {
        if (file is PhysicalUploadFileDef physFile)
        {
            req.AddFile(name, physFile.Path);
            return true;
        }

        if (file is not null)
        {
            req.AddFile(name, file.OpenRead, file.Name);
            return true;
        }

        return false;
    }

    public static bool AddSearch(this RestRequest req, ISearchInfo search)
    {
        if (!string.IsNullOrEmpty(search?.SearchTerm))
        {
            req.AddQueryParameter("s", search.SearchTerm);
            if (search.SearchType != SearchType.Contains)
            {
                req.AddQueryParameter("q", search.SearchType.GetEnumCodeString());
            }
            return true;
        }
        return false;
    }

    /// <summary>
    /// The index grows only for fields actually added, so fields City, (empty), Name produce f[0]
    /// and f[1] with no gap.
    /// </summary>
    public static int AddSearch(this RestRequest req, IEnumerable<IFieldSearchInfo> search)
    {
        int ix = 0;
        if (search is not null)
        {
            foreach (var item in search)
            {
                if (req.AddSearch(item, ix) is true)
                {
                    ix++;
                }
            }
        }
        return ix;
    }

    /// <summary>
    /// With ix 2 the keys are f[2][n], f[2][q] and f[2][s], and ix -1 gives bare n, q and s.
    /// Contains is never sent, and the term is optional.
    /// </summary>
    public static bool AddSearch(this RestRequest req, IFieldSearchInfo search, int ix)
    {
        if (string.IsNullOrEmpty(search?.Field))
        {
            return false;
        }

        string prefix = "";
        string suffix = "";

        string getName(string n) => prefix + n + suffix;

        if (ix != -1)
        {
            prefix = "f[" + ix + "][";
            suffix = "]";
        }

        req.AddQueryParameter(getName("n"), search.Field);

        if (search.SearchType != SearchType.Contains)
        {
            req.AddQueryParameter(getName("q"), search.SearchType.GetEnumCodeString());
        }

        if (!string.IsNullOrEmpty(search?.SearchTerm))
        {
            req.AddQueryParameter(getName("s"), search.SearchTerm);
        }

        return true;
    }
}
