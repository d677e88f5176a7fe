/*
 * SaveAsync awaits GenerateReport and then SaveReport with the same path, so content is built
 * before it is written. Open displays a saved report.
 */
using System.Threading.Tasks;

namespace PartCompare.Application.Reports
{
    public abstract class BaseReport
    {
        protected abstract Task GenerateReport(ReportModel model, string path);
        protected abstract Task SaveReport(string path);
        public virtual async Task SaveAsync(ReportModel model, string path)
        {
            await GenerateReport(model, path);
            await SaveReport(path);
        }
        public abstract void Open(string path);
    }
}
