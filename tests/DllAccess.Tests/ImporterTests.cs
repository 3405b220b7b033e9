using System.Collections;
using System.IO;
using System.Linq;
using Meteonorm7.Models;
using Xunit;

namespace DllAccess.Tests
{
    public class ImporterTests
    {
        // The monthly data of the web service: every data row may end with one more tab than the header.
        [Fact]
        public void ServiceRowsWithATrailingTabKeepTheirMonths()
        {
            var rows = new[] { "mn7 import file;year=2015", "y\tm\tgh\tta" }
                .Concat(Enumerable.Range(1, 12).Select(m => $"2015\t{m}\t{m * 10}\t{m}.5\t"));
            var data = WebserviceLayer.ConvertCSVResponseToImportedData(string.Join("\r\n", rows));

            Assert.Equal(2015, data.Year);
            for (int m = 1; m <= 12; m++)
            {
                Assert.Equal(m * 10f, data.GetValue(ImportedDataHeaders.gh, m));
                Assert.Equal(m + 0.5f, data.GetValue(ImportedDataHeaders.tt, m));
            }
        }

        // A user location whose coordinate is no number is left out, not placed at 0°.
        [Fact]
        public void XmlLocationWithACoordinateThatIsNoNumberIsLeftOut()
        {
            var file = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + ".xml");
            try
            {
                const string place = "<location><name>{0}</name><latitude>{1}</latitude><longitude>7.44</longitude><altitude>540</altitude><timezone>1</timezone></location>";
                File.WriteAllText(file, "<locations>" + string.Format(place, "Bern", "46.95") + string.Format(place, "Comma", "46,95") + "</locations>");

                // the importer is internal to the program: called by name, as its menu calls it
                var importer = typeof(Location).Assembly.GetType("Meteonorm7.Models.Importers.CustomLocationImporter");
                var locations = (IEnumerable)importer.GetMethod("ImportLocationsFromFile").Invoke(null, new object[] { file });
                var location = (Location)Assert.Single(locations);

                Assert.Equal("Bern", location.name);
                Assert.Equal(46.95, location.Coordinates.Latitude);
            }
            finally
            {
                File.Delete(file);
            }
        }
    }
}
