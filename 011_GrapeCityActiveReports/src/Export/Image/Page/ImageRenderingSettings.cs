using System.Drawing;
using GrapeCity.ActiveReports.rsProcessing.ObjectBuilder;
using GrapeCity.ActiveReports.ImageRenderers.PageControl;
using GrapeCity.ActiveReports.rdl.Desktop;
using GrapeCity.ActiveReports.PageReportModel;

namespace GrapeCity.ActiveReports.Export.Image.Page
{
}
