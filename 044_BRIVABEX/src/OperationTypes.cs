/*
 * Names the three kinds of batch operation: attachments, key-ins and reports.
 */
namespace BRIVABEX
{
   internal enum OperationTypes
   {
      Attachments,
      Keyins,
      Reports
   }
}
