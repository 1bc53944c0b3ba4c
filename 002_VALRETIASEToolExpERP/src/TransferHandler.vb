' Runs one export pass by driving a caller-supplied input parser and output formatter through a
' fixed sequence: read input items, prepare output, write node files, write BOM files when the
' parser found assembly elements, then finalize. The three collaborators are kept in fields for
' the duration of the call. Failures do not throw; they are logged, and the formatter's error
' text, or else the parser's, is copied into ErrorText for the caller.
Imports log4net
Imports System.Reflection

Public Class TransferHandler
   Private logger As ILog = LogManager.GetLogger((MethodBase.GetCurrentMethod.DeclaringType))

   Private _InParser As VALRETIA.Framework.Interfaces.ITransferInputParser
   Private _OutConfig As VALRETIA.Framework.Interfaces.ITransferOutputOptions
   Private _OutFomatter As VALRETIA.Framework.Interfaces.ITransferOutputFormatter

   ''' <summary>
   ''' Holds the last failure message; DoTransfer never clears it, so text from an earlier call
   ''' survives when a later failure leaves both source texts empty.
   ''' </summary>
   Private _ErrorText As String = ""
   Property ErrorText() As String
      Get
         Return _ErrorText
      End Get
      Set(ByVal value As String)
         _ErrorText = value
      End Set
   End Property
   Public Function DoTransfer(ByVal Parser As VALRETIA.Framework.Interfaces.ITransferInputParser, ByVal OutputConfig As VALRETIA.Framework.Interfaces.ITransferOutputOptions, ByVal Formatter As VALRETIA.Framework.Interfaces.ITransferOutputFormatter) As Boolean
      logger.Info("Start Transfer")
      _InParser = Parser
      _OutConfig = OutputConfig
      _OutFomatter = Formatter

      logger.Info("Start read input information ")
      Dim NodesWritten As Boolean
      Dim BomWritten As Boolean
      Dim OutputClosed As Boolean

      If _InParser.ReadInputItems Then
         logger.Debug("Got input information, prepare output information ")
         If _OutFomatter.InitOutput(_OutConfig, _InParser) Then
            logger.Debug("output information ready, write output file(s)")
            ' A node failure does not stop the pass; the BOM step below still runs, and its error
            ' text, if any, overwrites this one.
            NodesWritten = _OutFomatter.WriteNodes(_InParser.TConfig, _InParser)
            If NodesWritten Then
               logger.Debug("Write output of node file(s) ready")
            Else
               If _OutFomatter.ErrText <> "" Then
                  ErrorText = _OutFomatter.ErrText
               ElseIf _InParser.ErrText <> "" Then
                  ErrorText = _InParser.ErrText
               End If
            End If
            If _InParser.UniqueAsmElementList.Count > 0 Then
               BomWritten = _OutFomatter.WriteBom(_InParser.TConfig, _InParser)
               If BomWritten Then
                  logger.Debug("Write output of BOM file(s) ready")
               Else
                  If _OutFomatter.ErrText <> "" Then
                     ErrorText = _OutFomatter.ErrText
                  ElseIf _InParser.ErrText <> "" Then
                     ErrorText = _InParser.ErrText
                  End If
               End If
            Else
               ' An empty element list counts as success, so finalizing still depends only on the
               ' node result.
               BomWritten = True
               logger.Debug("No BOM Elements found")
            End If

            ' Output is finalized only when both steps succeeded; the finalize result is not
            ' checked and True is returned.
            If NodesWritten And BomWritten Then
               OutputClosed = _OutFomatter.FinalizeOuput
               Return True
            End If
         Else
            logger.Error(_OutFomatter.ErrText)
            ErrorText = _OutFomatter.ErrText
            MsgBox(_OutFomatter.ErrText, MsgBoxStyle.Exclamation, "Export ERP")
         End If
      Else
         logger.Error("Error while reading data, no files created.")
         ErrorText = _InParser.ErrText
      End If

      logger.Info("End Transfer")
      ' OutputClosed is only assigned on the early-return path, so every path reaching here
      ' returns False.
      Return OutputClosed
   End Function

End Class
