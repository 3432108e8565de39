USE [PelnoVik]
GO
/* The relations of the tables: deleting a file deletes its batches, a batch its payments, */
/* a payment its invoices and an invoice its free texts (the triggers of Profile.sql). */
ALTER TABLE [dbo].[Batch] ADD CONSTRAINT [FK_Batch_BabelFile] FOREIGN KEY ([Company_ID], [BabelFile_ID])
  REFERENCES [dbo].[BabelFile] ([Company_ID], [BabelFile_ID]) ON DELETE CASCADE
GO
ALTER TABLE [dbo].[Payment] ADD CONSTRAINT [FK_Payment_Batch] FOREIGN KEY ([Company_ID], [BabelFile_ID], [Batch_ID])
  REFERENCES [dbo].[Batch] ([Company_ID], [BabelFile_ID], [Batch_ID]) ON DELETE CASCADE
GO
ALTER TABLE [dbo].[Invoice] ADD CONSTRAINT [FK_Invoice_Payment] FOREIGN KEY ([Company_ID], [BabelFile_ID], [Batch_ID], [Payment_ID])
  REFERENCES [dbo].[Payment] ([Company_ID], [BabelFile_ID], [Batch_ID], [Payment_ID]) ON DELETE CASCADE
GO
ALTER TABLE [dbo].[Freetext] ADD CONSTRAINT [FK_Freetext_Invoice] FOREIGN KEY ([Company_ID], [BabelFile_ID], [Batch_ID], [Payment_ID], [Invoice_ID])
  REFERENCES [dbo].[Invoice] ([Company_ID], [BabelFile_ID], [Batch_ID], [Payment_ID], [Invoice_ID]) ON DELETE CASCADE
GO
