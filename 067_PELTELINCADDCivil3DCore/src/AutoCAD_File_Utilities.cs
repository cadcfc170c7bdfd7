/*
 * Searches a project directory tree for files of one extension and returns their full paths in
 * upper case. GetSheetSetFilesList collects .dst sheet set files and then drops the master
 * template under the project's DATA folder. GetPostscriptFilesList collects .ps files unfiltered.
 * Both delegate to the recursive GetProjectFilesByExtension, which fills a shared list with each
 * folder's files before descending into its subfolders.
 */
using System;
using System.Collections.Generic;
using System.IO;

using Acmgd = Autodesk.AutoCAD.ApplicationServices.Application;
using ACSMCOMPONENTS25Lib;


namespace PELTELIN.CADD.Civil3D.Core
{
  public class AutoCAD_File_Utilities
  {
    public static List<string> GetSheetSetFilesList(string projectDirectory)
    {
      List<string> dstFileList = new List<string>();

      // Built in upper case because every collected path is upper-cased, e.g. C:\Proj gives
      // C:\PROJ\DATA\PELTELIN MASTER SHEET SET TEMPLATE.DST.
      string dstDefaultTemplatePath = projectDirectory.ToUpper() + @"\DATA\PELTELIN MASTER SHEET SET TEMPLATE.DST";

      AutoCAD_File_Utilities.GetProjectFilesByExtension(projectDirectory, "*.dst", ref dstFileList);

      List<string> listOut = new List<string>();
      foreach (string dstFile in dstFileList)
      {
        // Both sides are upper case, so the template is excluded however its path was cased on
        // disk.
        if (dstFile.ToUpper() != dstDefaultTemplatePath)
          listOut.Add(dstFile);
      }

      return listOut;
    }

    public static List<string> GetPostscriptFilesList(string projectDirectory)
    {
      List<string> psFileList = new List<string>();

      AutoCAD_File_Utilities.GetProjectFilesByExtension(projectDirectory, "*.ps", ref psFileList);

      return psFileList;
    }

    /// <summary>
    /// Depth-first: this folder's matches are added before any subfolder's, and every level appends
    /// to the same list passed down by reference.
    /// </summary>
    private static void GetProjectFilesByExtension(string projectDirectory, string fileFormat, ref List<string> fileList)
    {
      DirectoryInfo dirInfo = new DirectoryInfo(projectDirectory);
      foreach (FileInfo file in dirInfo.GetFiles(fileFormat))
        fileList.Add(file.FullName.ToUpper());

      foreach (DirectoryInfo subDirInfo in dirInfo.GetDirectories())
        GetProjectFilesByExtension(subDirInfo.FullName, fileFormat, ref fileList);
    }

  }//end AutoCAD_File_Utilities

}//end namespace Civil3D.Core
