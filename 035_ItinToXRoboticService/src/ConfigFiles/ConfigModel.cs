/*
 * Describes the service's configuration as a data contract: scalar settings, a list of per-office
 * queue settings, web service credentials and customisation details. The constructor gives the
 * three reference members empty instances, so code that builds a model can add to PCCorOfficeIDs
 * at once, as the example generator does.
 */
using Navitas.ApplicationFramework.Models.General;
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace ItinToXRoboticService.ConfigFiles
{
    /// <summary>
    /// The Name sets the serialized root element to NavitasItinToXRoboticConfig instead of
    /// ConfigModel.
    /// </summary>
    [DataContract(Name = "NavitasItinToXRoboticConfig")]
    public class ConfigModel
    {
        public ConfigModel()
        {
            PCCorOfficeIDs = new List<PCCSettings>();
            WebServiceAPICredentials = new APICredentials();
            CustomisationInfo = new CustomisationDetails();
        }
        [DataMember]
        public string TimerInterval { get; set; }

        [DataMember]
        public string LogFileBucketName { get; set; }

        [DataMember]
        public string GDSToUse { get; set; }

        [DataMember]
        public bool NeedToEmulate { get; set; }

        [DataMember]
        public List<PCCSettings> PCCorOfficeIDs { get; set; }

        [DataMember]
        public APICredentials WebServiceAPICredentials { get; set; }

        [DataMember]
        public CustomisationDetails CustomisationInfo { get; set; }
    }

    [DataContract]
    public class PCCSettings
    {
        [DataMember]
        public string ProcessQ { get; set; }
        [DataMember]
        public string RejectQ { get; set; }
        [DataMember]
        public string PCCorOfficeID { get; set; }
    }

    [DataContract]
    public class CustomisationDetails
    {
        [DataMember]
        public bool CustomisationRequired { get; set; }
        [DataMember]
        public string CustomisationName { get; set; }

    }

}
