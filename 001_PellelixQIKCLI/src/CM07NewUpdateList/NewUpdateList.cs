/*
 * Defines an activity that runs one PowerShell command line built from a template whose $(Name)
 * tokens match the parameter names registered in the constructor. Every parameter is marked
 * AsCommandArgument, the usage that InputParameterCollection.GetUpdatedArguments substitutes.
 * Every token in the template sits inside single quotes, so in execution mode
 * InputParameter.UpdateArguments doubles any single quote in a value before inserting it. The
 * AddPublishedData calls declare the outputs the designer shows.
 */
using Pellelix.QIK.CLI.Runtime.PowerShell;
using Pellelix.QuickIntegrationKit;

namespace CM07NewUpdateList
{
    [PellelixObject("New Update List",
        ShowFilters = false,
        Description =
            "Create a new Update List in ConfigMgr 2007 by supplying a comma-delimited list of update IDs or Article IDs.",
        LicenseKey = "")]
    public class NewUpdateList : RunPowerShellBase
    {
        /// <summary>
        /// The $conn text is not a $(Name) token and passes through substitution unchanged. For
        /// example, an "Update list name" of O'Brien Patches becomes -updateListName 'O''Brien
        /// Patches'.
        /// </summary>
        public NewUpdateList()
            : base(". CMIP_SoftwareUpdates.ps1; $conn = Connect-SCCMServer -sccmserver '$(SCCM Server)' -sitename '$(Site Name)' -username '$(Username)' -password '$(Password)'; New-SCCMUpdateList -sccmserver $conn -updateListName '$(Update list name)' -updateListDesc '$(Description)' -updateIDs '$(UpdateIDs)' -articleIDs '$(Article IDs)'"
            )
        {
            AddParameter("SCCM Server").AsCommandArgument();
            AddParameter("Site Name").AsCommandArgument();
            AddParameter("Username").AsCommandArgument();
            // PasswordProtect marks the designer input as a password and makes PublishedValue
            // return "*****" instead of the entered value. RuntimeValue, which goes into the
            // executed command, is still the real value.
            AddParameter("Password").PasswordProtect().AsCommandArgument();
            AddParameter("Description").AsCommandArgument();
            AddParameter("UpdateIDs").AsCommandArgument();
            AddParameter("Article IDs").AsCommandArgument();
            AddParameter("Update list name").AsCommandArgument();
            // The designer input starts at "0" and offers only the four listed strings as choices.
            AddParameter("Logging Level").AsCommandArgument().WithDefaultValue("0").WithListBrowser(new[] {"0", "1", "2", "3"});

            // Each output passes an id, a display name, a description and a fourth string.
            // PublishedData.Declare registers the output under the display name, such as _CI_ID,
            // not under the id.
            AddPublishedData(new ReadPowerShellProperty("855033a1-3c80-413f-bef6-0f7dc7698a11", "_CI_ID", "The ID of the new update list created by Configuration Manager", "CI_ID"));
            AddPublishedData(new ReadPowerShellProperty("2b5605c8-2e34-4695-a438-5f234a56b96a", "_CI_UniqueID", "The 'CI_UniqueID' property", "CI_UniqueID"));
            AddPublishedData(new ReadPowerShellProperty("22946b57-db34-4813-a6de-5c2c4724bca5", "_CIType_ID", "The 'CIType_ID' property", "CIType_ID"));
            AddPublishedData(new ReadPowerShellProperty("9f3df695-a5c1-4b44-91f2-b011981b4d50", "_CIVersion", "The version number of this list", "CIVersion"));
            AddPublishedData(new ReadPowerShellProperty("6b6a09b7-2be1-474e-a2c3-9fa3ae6027c9", "_CreatedBy", "User who created this update list", "CreatedBy"));
            AddPublishedData(new ReadPowerShellProperty("5ab7f9dc-73e1-40b1-b6df-eeb84525863d", "_DateCreated", "Date Created", "DateCreated"));
            AddPublishedData(new ReadPowerShellProperty("50890560-f7f5-4b5f-a151-89af5becc9d5", "_DateLastModified", "The last time this update list was modified", "DateLastModified"));
            AddPublishedData(new ReadPowerShellProperty("e1ffb71b-a661-44c7-97a2-5551cab904ca", "_LastModifiedBy", "User who last modified this update list", "LastModifiedBy"));
            AddPublishedData(new ReadPowerShellProperty("40e2f6c6-86e9-4b9a-8825-511a36edbe08", "_LocalizedDisplayName", "The display name for this update list", "LocalizedDisplayName"));
            AddPublishedData(new ReadPowerShellProperty("80970c24-bda1-4eb0-b724-0cc8cc99e6b3", "_SDMPackageXML", "", "SDMPackageXML"));
            AddPublishedData(new ReadPowerShellProperty("3ff4797a-791a-4ebc-969a-3d24ce79078b", "_SourceSite", "The site code for this update list", "SourceSite"));
            AddPublishedData(new ReadPowerShellProperty("5b9d61d4-8888-426e-b86d-2eb9045fd2a5", "_Updates", "Updates included in this update list", "UpdateList"));
            AddPublishedData(new ReadPowerShellProperty("12b0d9d7-5552-4eff-ac0d-e6f6586d6355", "_LocalizedPropertyLocaleID", "The locale for this update list", "LocalizedPropertyLocaleID"));
            AddPublishedData(new ReadPowerShellProperty("c4faaa33-831b-41ca-979e-ca03d9cc7a2a", "_WMIPath", "The full WMI class path for this CI", "__PATH"));
        }
    }
}
