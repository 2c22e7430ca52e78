/*
 * Fixed integer codes for survey settings: FTP server and login, protocol, file name, and data and
 * image folders.
 */
namespace Renmenex.SurveyManagement.DAL.Enums
{
    public enum SurveySettings
    {
        FtpServer = 1,
        FtpUser = 2,
        FtpPassword = 3,
        Protocol=4,
        FileName=5,
        FtpFolder = 6,
        LocalFolder = 7,

        FtpImageFolder = 8,  
        LocalImageFolder = 9,
    }
}
