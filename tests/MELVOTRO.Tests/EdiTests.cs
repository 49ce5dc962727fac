/*
 * Tests the EDI import pipeline and field validation with a test office module. OfficeModule is
 * the entity module EDI calls: getData answers lookups, or returns an error when failLookup is
 * set, updateOffice records what would be saved, and each validation hook checks one field. NewEdi
 * injects the module into a new EDI by reflection. Check builds a Validation over one row with a
 * given field scope, which the last two tests pass to the real office and rate sheet modules.
 */
using System.Collections;
using System.Data;
using System.Reflection;
using com.TheSilentGroup.Fluorine;
using GALTEVIO.Framework;
using MELVOTRO.Framework.CommonObjects;
using Xunit;

namespace MELVOTRO.Tests
{
    /// <summary>An office module as EDI reaches it: looked up by getData, saved by updateOffice.</summary>
    public class OfficeModule : RemoteObjectHandler, IValidation
    {
        /// <summary>
        /// The table is empty, so a lookup finds no existing record unless a test fills it.
        /// </summary>
        public DataTable existing = new DataTable();
        /// <summary>
        /// Stays null until updateOffice runs, which lets tests prove nothing was saved.
        /// </summary>
        public ASObject saved;
        public ASObject reply = new ASObject();

        public bool failLookup;

        public ASObject getData(ASObject request)
        {
            if (failLookup)
                return new ASObject { ["errors"] = new[] { new ASObject { ["message"] = "Office lookup failed" } } };
            ASObject data = new ASObject();
            data["table"] = existing;
            ASObject result = new ASObject();
            result["data"] = data;
            return result;
        }

        public ASObject updateOffice(ASObject request)
        {
            saved = request;
            return reply;
        }

        public bool prepImport(ref Validation validation)
        {
            // Names longer than 10 characters add a row error. The hook returns whether the row is
            // still free of errors.
            validation.validLength("OfficeName", 10);
            return !validation.rowErrorsExist;
        }

        public bool validateData(ref Validation validation)
        {
            validation.required("OfficeName");
            return !validation.rowErrorsExist;
        }
    }

    public class EdiTests
    {
        static EDI NewEdi(OfficeModule module)
        {
            EDI edi = new EDI(EDI.ImportType.WJ_WEBSERVICES_API, 1, 2);
            // Replacing the private entityModule makes ProcessData call this module.
            typeof(EDI).GetField("entityModule", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(edi, module);
            return edi;
        }

        static ASObject Row(string id, string name)
        {
            ASObject label = new ASObject();
            label["label"] = "Office Name";
            ASObject map = new ASObject();
            map["OfficeName"] = label;
            ASObject row = new ASObject();
            row["OfficeID"] = id;
            row["OfficeName"] = name;
            row["validationFieldMap"] = map;
            return row;
        }

        static Hashtable Lines(ASObject request)
        {
            return (Hashtable)((Hashtable)request["parameters"])["lines"];
        }

        [Fact]
        public void LookupErrorStopsTheRowBeforeValidation()
        {
            OfficeModule module = new OfficeModule { failLookup = true };
            ASObject row = Row("NY", "New York");
            ASObject result = NewEdi(module).ProcessData(row);
            // ProcessData returns the same row object with the lookup's error in its errors list,
            // and never reaches updateOffice.
            Assert.Same(row, result);
            Assert.Equal("Office lookup failed", ((Hashtable)((ArrayList)result["errors"])[0])["message"]);
            Assert.Null(module.saved);
        }

        [Fact]
        public void CustomFieldValuesOfTheRowMergeIntoTheRecord()
        {
            ASObject rec = new ASObject { ["ProjectCF"] = new ASObject { ["values"] = new ASObject { ["12"] = "old", ["13"] = "kept" } } };
            ASObject row = new ASObject { ["CF1Key"] = "ProjectCF", ["ProjectCF"] = new ASObject { ["values"] = new ASObject { ["12"] = "new" } } };
            object[] args = { rec, row, Validation.ValidationFieldScope.AllFields };
            // The row's CF1Key names the custom field entry to merge, and its values go into the
            // record's entry key by key. Key 12 is overwritten, and key 13, absent from the row,
            // survives.
            typeof(EDI).GetMethod("updateFields", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(NewEdi(new OfficeModule()), args);
            Hashtable values = (Hashtable)((Hashtable)rec["ProjectCF"])["values"];
            Assert.Equal("new", values["12"]);
            Assert.Equal("kept", values["13"]);
        }

        static Validation Check(ASObject row, Validation.ValidationFieldScope scope)
        {
            // A null handler and an empty field map leave only the module's own rules to apply.
            RemoteObjectHandler handler = null;
            Hashtable map = new Hashtable();
            Validation v = new Validation(ref handler, ref map, ref row, scope, new DBSession());
            // Errors are written as text into the row's "errors" column, which the tests read
            // back.
            v.errorColumn = "errors";
            return v;
        }

        [Fact]
        public void OfficeRowsNeedIdAndNameWithinTheirLengths()
        {
            IValidation office = new MELVOTRO.Modules.Admin.Company.Office();
            Validation v = Check(new ASObject { ["OfficeID"] = "NY", ["OfficeName"] = "New York" }, Validation.ValidationFieldScope.AllFields);
            Assert.True(office.prepImport(ref v) && office.validateData(ref v));

            // 51 characters exceed the OfficeID length limit, and the row has no OfficeName, so
            // both hooks fail and both messages appear.
            v = Check(new ASObject { ["OfficeID"] = new string('x', 51) }, Validation.ValidationFieldScope.AllFields);
            Assert.False(office.prepImport(ref v));
            Assert.False(office.validateData(ref v));
            string errors = (string)v.row["errors"];
            Assert.Contains("OfficeID is longer", errors);
            Assert.Contains("OfficeName is required", errors);
        }

        [Fact]
        public void RateSheetHeaderAndLinesAreCheckedForTheirOwnFields()
        {
            IValidation sheet = new MELVOTRO.Modules.Admin.Billing.ServiceRateSheet();
            Validation header = Check(new ASObject { ["RateSheetName"] = "Standard" }, Validation.ValidationFieldScope.HeaderFieldsOnly);
            Assert.True(sheet.validateData(ref header));

            // The same row passes with header scope but fails with detail scope, because the line
            // field ServiceKey is missing.
            Validation line = Check(new ASObject { ["RateSheetName"] = "Standard" }, Validation.ValidationFieldScope.DetailFieldsOnly);
            Assert.False(sheet.validateData(ref line));
            Assert.Contains("ServiceKey is required", (string)line.row["errors"]);
        }
    }
}
