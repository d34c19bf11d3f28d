# Stand-in of the SCCM (ConfigMgr 2007) software-updates script that 001 "New Update List" dot-sources:
# Connect-SCCMServer and New-SCCMUpdateList only. No site server can be had, so the site is a folder
# under the temp directory: each new update list (SMS_AuthorizationList) is kept there as one line
# and gets the next CI_ID. Article IDs stand for their updates as given (there is no update catalog).

function Connect-SCCMServer($sccmserver, $sitename, $username, $password) {
    [pscustomobject]@{
        Server    = $sccmserver
        SiteCode  = $sitename
        Namespace = "root\sms\site_$sitename"
        UserName  = $username
        Store     = Join-Path ([IO.Path]::GetTempPath()) "sccm-site-$sitename.txt"
    }
}

function New-SCCMUpdateList($sccmserver, $updateListName, $updateListDesc, $updateIDs, $articleIDs) {
    $updates = @("$updateIDs" -split ',') + @("$articleIDs" -split ',') | ForEach-Object { $_.Trim() } | Where-Object { $_ }
    Add-Content -LiteralPath $sccmserver.Store -Value $updateListName
    $id = 16777216 + @(Get-Content -LiteralPath $sccmserver.Store).Count
    $now = (Get-Date).ToUniversalTime().ToString('yyyyMMddHHmmss.ffffff+000')
    $escape = [Security.SecurityElement]
    [pscustomobject]@{
        CI_ID                     = $id
        CI_UniqueID               = "ScopeId_$($sccmserver.SiteCode)/AuthList_$([guid]::NewGuid())"
        CIType_ID                 = 9
        CIVersion                 = 1
        CreatedBy                 = $sccmserver.UserName
        DateCreated               = $now
        DateLastModified          = $now
        LastModifiedBy            = $sccmserver.UserName
        LocalizedDisplayName      = $updateListName
        LocalizedPropertyLocaleID = [cultureinfo]::CurrentUICulture.LCID
        SDMPackageXML             = "<AuthorizationList><DisplayName>$($escape::Escape($updateListName))</DisplayName><Description>$($escape::Escape($updateListDesc))</Description><Updates>" + (($updates | ForEach-Object { "<Update>$($escape::Escape($_))</Update>" }) -join '') + "</Updates></AuthorizationList>"
        SourceSite                = $sccmserver.SiteCode
        UpdateList                = $updates
        __PATH                    = "\\$($sccmserver.Server)\$($sccmserver.Namespace):SMS_AuthorizationList.CI_ID=$id"
    }
}
