-- Tables of the add-script page, the two SSH templates, and the role of the user that
-- src/web.config signs in.

CREATE TABLE PowerShellScripts (
    ScriptID INT AUTO_INCREMENT PRIMARY KEY,
    ScriptName VARCHAR(255) NOT NULL,
    ScriptDescription VARCHAR(1000) NOT NULL,
    ScriptType ENUM('Password Reset', 'Account Discovery', 'Password Validation') NOT NULL,
    Script MEDIUMTEXT NOT NULL
);

CREATE TABLE SSHTemplates (
    TemplateID INT PRIMARY KEY,
    TemplateName VARCHAR(255) NOT NULL,
    Script MEDIUMTEXT NOT NULL
);

CREATE TABLE SecurityAdminRoles (
    UserID VARCHAR(255) NOT NULL,
    RoleName VARCHAR(255) NOT NULL,
    PRIMARY KEY (UserID, RoleName)
);

INSERT INTO SSHTemplates VALUES
(-1, 'SSH Template - Remote Commands',
'# Runs commands on the host over SSH; edit the commands for your host.
param([string]$HostName, [string]$UserName, [string]$OldPassword, [string]$NewPassword)
ssh "$UserName@$HostName" "echo ''${UserName}:${NewPassword}'' | sudo chpasswd"'),
(-2, 'SSH Template - Remote Shell',
'# Opens a pseudo terminal on the host over SSH and answers the passwd prompts.
param([string]$HostName, [string]$UserName, [string]$OldPassword, [string]$NewPassword)
"$OldPassword`n$NewPassword`n$NewPassword`n" | ssh -tt "$UserName@$HostName" passwd');

INSERT INTO SecurityAdminRoles VALUES ('admin', 'PS PowerShell Scripts');
