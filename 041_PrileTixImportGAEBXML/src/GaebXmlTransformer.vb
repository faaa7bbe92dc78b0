' Converts a GAEB XML document into a TML document in two streaming passes. The first pass copies
' the source nodes into a TML root and renumbers CtlgAssign attributes from the shared cursor. It
' also lifts each qty element out of its text block into an item-list entry, and queues every text
' block's first child with an ANSI or an RTF text builder. After both builders are committed, the
' second pass re-reads that intermediate output and replaces each text block's markup with the
' converted text, taken from the builders in the same order. Progress and cancellation are checked
' at every buyercostcenter element in both passes.
Imports PrileTix.Contracts
Imports PrileTix.Import.Contracts
Imports UIControls.Contracts
Imports System.IO
Imports log4net
Imports System.Text
Imports System.Xml
Imports System.Xml.Linq
Imports TextConverter.Contracts
Imports ObjectFactory.Contracts


''' <summary>
''' One instance handles one source document, because the cursor in _xD is advanced and re-pointed
''' while Transform runs.
''' </summary>
Friend NotInheritable Class GaebXmlTransformer

#Region "Declarations"

	''' <summary>
	''' Converter resolved under the ANSI key; it backs TextBuilderANSI and ParseTMLText.
	''' </summary>
	Private _tcANSI As ITextConverter = Nothing
	Private _tcRTF As ITextConverter = Nothing
	''' <summary>
	''' Wraps the source document; Advance() supplies the successive CtlgAssign values, and SetNode
	''' receives each rewritten text block.
	''' </summary>
	Private _xD As XNodeCursor = Nothing
	Private log As ILog = log4net.LogManager.GetLogger(Me.GetType())
	''' <summary>
	''' Namespace of the source document, needed to find qty elements inside text blocks.
	''' </summary>
	Private _ns As XNamespace = Nothing
	''' <summary>
	''' Built from the import buffer's file name; QUAddEmptyQt uses it to turn a qty element into a
	''' file path.
	''' </summary>
	Private _delim As ImageExtractor = Nothing
	Private _importObj As IImport = Nothing
	Private _plugin As PrileTix.Contracts.IPlugin = Nothing
	Private _importProtocol As UIControls.Contracts.INotifications = Nothing
	Private _notifier As MessageNotifier = Nothing

#End Region


#Region "Constructor"

	''' <summary>
	''' Each collaborator is resolved in turn; on any failure the error is only logged, so later
	''' fields stay Nothing and Transform then fails inside its own Try and returns Nothing.
	''' </summary>
	Public Sub New(iObject As ObjectFactory.Contracts.IObjectFactory, xd As XDocument, ns As XNamespace)
		Try

			_xD = New XNodeCursor(xd)
			_tcANSI = iObject.Resolve(Of ITextConverter)("TextConverter.ANSI", Nothing)
			_tcRTF = iObject.Resolve(Of ITextConverter)("TextConverter.RTF", Nothing)
			_ns = ns

			_importObj = iObject.Resolve(Of IImport)("PrileTix.Import", New Object() {iObject})
			' The import object must also implement IPlugin, and later INotifier, because progress
			' and item-type lookups go through these casts.
			_plugin = DirectCast(_importObj, PrileTix.Contracts.IPlugin)
			_delim = New ImageExtractor(New FileInfo(_importObj.ImportObject.Buffer.FileName))

			_importProtocol = _importObj.ImportObject.ImportProtocols(IImportObject.ProtocolKeys.Import)

			_notifier = New MessageNotifier(_plugin, _importProtocol)

		Catch ex As Exception
			log.Error(String.Format("LE_Processor create failed: {0}", ex.Message), ex)
		End Try
	End Sub
#End Region

#Region "PublicMethods"
	''' <summary>
	''' Returns the TML output, an empty TMLOutputStream if cancel was set by a progress callback,
	''' or Nothing if any step threw.
	''' </summary>
	Public Function Transform(ByRef cancel As Boolean) As ITMLOutput
		Return TMLProcessing(_xD, cancel)
	End Function

#End Region

#Region "MainMethods"

	''' <summary>
	''' Errors anywhere are logged and turned into a Nothing result. An error in the second pass is
	''' first passed to SetTMLProgressChanged and then rethrown to that outer handler.
	''' </summary>
	Private Function TMLProcessing(xd As XNodeCursor, ByRef cancel As Boolean) As ITMLOutput
		Dim xmlTML As ITMLOutput = New TMLOutputStream()
		Dim isElement As Boolean = False
		Dim trgSettings As XmlWriterSettings
		Dim startReading As Boolean = True
		Dim itemCount As Long = 0


		Try
			trgSettings = New XmlWriterSettings()
			trgSettings.Indent = True
			trgSettings.IndentChars = ("    ")
			trgSettings.Encoding = New UTF8Encoding(False)

			Dim textBuilderANSI = New TextBuilderANSI(_tcANSI)
			Dim textBuilderRTF = New TextBuilderRTF(_tcRTF)
			' Item-list entries built from qty elements wait here until the next itemlist element
			' is reached.
			Dim lstRTFElement As New List(Of XElement)

			Using srcReader As XmlReader = xd.GetNode().CreateReader()
				Using trgWriter As XmlWriter = xmlTML.CreateXMLWriter(trgSettings)
					srcReader.MoveToContent()
					trgWriter.WriteStartElement("TML")

					While True

						' XNode.ReadFrom leaves the reader on the node after the element it
						' consumed, so a Read here would skip that node; startReading = False
						' suppresses exactly one Read.
						If startReading Then
							If Not srcReader.Read() Then
								Exit While
							End If
						Else
							'the current node was already positioned by XNode.ReadFrom
							startReading = True
						End If

						Select Case srcReader.NodeType

							Case XmlNodeType.None
								Exit While

							Case XmlNodeType.Element
								Dim setBuyerCostCenter As Boolean = srcReader.LocalName.ToLower() = "buyercostcenter"

								trgWriter.WriteStartElement(srcReader.Prefix, srcReader.Name, Nothing)

								If srcReader.HasAttributes Then
									While srcReader.MoveToNextAttribute()

										' Every attribute whose name starts with "xml" is dropped
										' here, so namespace declarations are not copied.
										If Not srcReader.Name.ToLower().StartsWith("xml") Then
											Select Case srcReader.Name.ToLower()

												Case "xml:space"
													Continue While

												Case "ctlgassign"
													' The source value is discarded; each CtlgAssign
													' gets the next number from the shared cursor, in
													' document order.
													trgWriter.WriteAttributeString(srcReader.Name, xd.Advance().ToString())
													Exit Select

												Case Else
													trgWriter.WriteAttributeString(srcReader.Name, srcReader.Value)
													Exit Select
											End Select
										End If
									End While
									srcReader.MoveToElement()
								End If

								' An empty element produces no EndElement from the reader, so it
								' is closed at once.
								If srcReader.IsEmptyElement Then
									Try
										trgWriter.WriteEndElement()
									Catch
										SetTMLProgressChanged(xmlTML, trgWriter, "Fehler beim Encoding > TML Output unvollständig.")
									End Try
								Else
									Dim strElementName = srcReader.Name.ToLower()

									Select Case strElementName

										Case "description", _
											"treatmentoptions", _
											"shorttext", _
											"textfield", _
											"text"

											' Reads the whole text block, end tag included, so the
											' matching WriteEndElement below must close the start
											' tag written above.
											Dim xTML = DirectCast(XNode.ReadFrom(srcReader), XElement)
											Dim strTypeName As String

											startReading = False
											If Not IsNothing(xTML) AndAlso xTML.Nodes().Count() > 0 Then
												Dim encoder As New UTF8Encoding
												Dim output = xTML.ToString().ToLower()

												If output.Contains("qty") Then
													' Each qty becomes a queued item-list entry; an
													' entry is added only when QUAddEmptyQt returns one.
													' All qty elements are then removed so they do not
													' stay in the text.
													For Each slquantity As XElement In xTML.Descendants(_ns + "qty")
														Dim qtElement As XElement = QUAddEmptyQt(slquantity)
														If qtElement IsNot Nothing Then
															lstRTFElement.Add(qtElement)
														End If
													Next
													xTML.Descendants(_ns + "qty").Remove()
												End If

												xTML = TMLUpdateText(xTML)
												' Only the first child node is kept in the output.
												' Its name picks the builder, and the second pass
												' repeats this same choice, so both passes must use
												' the same name lists or the queued texts get out of
												' step.
												strTypeName = DirectCast(xTML.Nodes()(0), XElement).Name.LocalName.ToLower()

												Select Case strTypeName
													Case "p", _
															"listitem", _
															"alternative", _
															"textfield", _
															"text"

														textBuilderANSI.AddElemToTextCollection(DirectCast(xTML.Nodes()(0), XElement))
														DirectCast(xTML.Nodes()(0), XElement).WriteTo(trgWriter)

														Exit Select


													Case "b", _
															"u"

														textBuilderRTF.AddElemToTextCollection(DirectCast(xTML.Nodes()(0), XElement))
														DirectCast(xTML.Nodes()(0), XElement).WriteTo(trgWriter)

														Exit Select


													Case Else
														textBuilderRTF.AddElemToTextCollection(DirectCast(xTML.Nodes()(0), XElement))
														DirectCast(xTML.Nodes()(0), XElement).WriteTo(trgWriter)

														Exit Select

												End Select

												trgWriter.WriteEndElement()

												' The cursor is pointed at the rewritten block.
												xd.SetNode(xTML)
											Else
												trgWriter.WriteEndElement()
											End If

											Exit Select

									End Select

									Try

										' With queued entries, the itemlist start tag is closed at
										' once and each entry is replayed after it. isElement
										' makes the next EndElement from the source be skipped
										' once.
										If srcReader.Name.ToLower() = "itemlist" AndAlso lstRTFElement.Count > 0 Then
											trgWriter.WriteEndElement()
											isElement = True
											For Each rtfElems As XElement In lstRTFElement
												Using subtree As XmlReader = rtfElems.CreateReader()
													While subtree.Read()
														Select Case subtree.NodeType
															Case XmlNodeType.Element
																trgWriter.WriteStartElement(subtree.LocalName)
																' The replayed elements take fresh CtlgAssign
																' numbers from the same counter as the copied
																' attributes, so numbering stays in one sequence.
																trgWriter.WriteAttributeString("CtlgAssign", xd.Advance().ToString())
																trgWriter.WriteAttributeString("Code", subtree.GetAttribute("Code"))
																If subtree.IsEmptyElement Then
																	trgWriter.WriteFullEndElement()
																End If
																Exit Select
															Case XmlNodeType.Text
																trgWriter.WriteString(subtree.Value)
																Exit Select
															Case XmlNodeType.EndElement
																trgWriter.WriteFullEndElement()
																Exit Select
														End Select
													End While
												End Using
											Next
											lstRTFElement.Clear()
										End If

									Catch ex As Exception
										log.Warn(ex)
										SetTMLProgressChanged(xmlTML, trgWriter, "Fehler beim Encoding > TML Output unvollständig.")
									End Try
								End If

								' Each buyercostcenter counts as one record. The progress callback
								' may set cancel, and then the work so far is discarded.
								If setBuyerCostCenter Then
									DirectCast(_plugin, PrileTix.Contracts.INotifier).SuccProgress(_plugin, cancel)
									If cancel Then
										Return New TMLOutputStream()
									End If
									itemCount += 1
								End If

								Exit Select

							Case XmlNodeType.Text
								trgWriter.WriteString(srcReader.Value)
								Exit Select


							Case XmlNodeType.EndElement
								If Not isElement Then
									trgWriter.WriteFullEndElement()
								End If
								isElement = False
								Exit Select


							Case XmlNodeType.XmlDeclaration
								Exit Select


							Case XmlNodeType.Comment
								trgWriter.WriteComment(srcReader.Value)
								Exit Select

							Case XmlNodeType.ProcessingInstruction
								trgWriter.WriteProcessingInstruction(srcReader.Name, srcReader.Value)
								Exit Select

							Case XmlNodeType.SignificantWhitespace
								trgWriter.WriteWhitespace(srcReader.Value)
								Exit Select

							Case Else
								Exit Select
						End Select

					End While

					trgWriter.Flush()
					' Flushing first lets the written output be complete before the writer is
					' closed and the buffer is reloaded.
					SetTMLProgressChanged(xmlTML, trgWriter, "Fehler beim Encoding > TML Output unvollständig.")
					trgWriter.Close()
				End Using
				srcReader.Close()
			End Using

			' The first pass's output becomes the input of the second pass.
			Dim xReload = New XDocument(xmlTML.ToXDocument())

			' Both builders must be committed after all elements are queued and before any
			' GetElemFromCollection call below.
			textBuilderANSI.Commit()
			textBuilderRTF.Commit()

			Dim rootAttributValue = String.Empty
			Dim strShortText = String.Empty
			Dim strLongtextBuffer = String.Empty

			Using srcReload As XmlReader = xReload.CreateReader()
				' The output stream is replaced, so the first pass's result survives only in
				' xReload.
				xmlTML = New TMLOutputStream()
				Using newOutput = xmlTML.CreateXMLWriter(trgSettings)
					Try
						srcReload.MoveToContent()
						newOutput.WriteStartElement("TML")

						While True
							If startReading Then
								If Not srcReload.Read() Then
									Exit While
								End If
							Else
								startReading = True
							End If

							Select Case srcReload.NodeType

								Case XmlNodeType.None
									Exit While

								Case XmlNodeType.Attribute
									newOutput.WriteAttributes(srcReload, False)
									Exit Select

								Case XmlNodeType.Element
									newOutput.WriteStartElement(srcReload.Prefix, srcReload.Name, Nothing)

									If srcReload.HasAttributes Then
										While srcReload.MoveToNextAttribute()
											newOutput.WriteAttributeString(srcReload.Name, srcReload.Value)
										End While
										srcReload.MoveToElement()
									End If

									Select Case srcReload.Name.ToLower()

										Case "buyercostcenter"

											' Progress is reported a second time for each record;
											' the CtlgAssign kept here labels error reports for
											' the text blocks that follow.
											DirectCast(_plugin, PrileTix.Contracts.INotifier).SuccProgress(_plugin, cancel)
											If cancel Then
												Return New TMLOutputStream()
											End If
											rootAttributValue = srcReload.GetAttribute("CtlgAssign")
											Exit Select

										Case "alp_shorttext"

											' The short text and long text values are kept only to
											' build the group name in error reports.
											strShortText = TMLUpdateAttribute(srcReload, newOutput, startReading)
											Exit Select

										Case "longtext"

											strLongtextBuffer = TMLUpdateAttribute(srcReload, newOutput, startReading)
											Exit Select

										Case "description", _
											"treatmentoptions", _
											"shorttext", _
											"textfield", _
											"text"

											Dim txtBuffer As String = String.Empty
											' The block's own markup is consumed and dropped; only
											' the builder's next result is written in its place.
											Dim xTML = DirectCast(XNode.ReadFrom(srcReload), XElement)
											Dim strTypeName As String

											If Not IsNothing(xTML) AndAlso xTML.Nodes().Count() > 0 Then
												strTypeName = DirectCast(xTML.Nodes()(0), XElement).Name.LocalName.ToLower()

												Select Case strTypeName
													Case "p", _
														 "listitem", _
														 "alternative", _
														 "textfield", _
														 "text"

														Try
															' If the builder throws, the error is reported for
															' the current record and txtBuffer stays empty, so
															' the element is written empty.
															txtBuffer = textBuilderANSI.GetElemFromCollection()
														Catch
															_notifier.ReportError(MessageFormatter.MessageCode.CheckedAlternateMessage, rootAttributValue, New Object() {BuildTextGroupName(strShortText, strLongtextBuffer)})
														End Try
														Exit Select


													Case "b", _
														 "u"

														Try
															txtBuffer = textBuilderRTF.GetElemFromCollection()
														Catch
															_notifier.ReportError(MessageFormatter.MessageCode.CheckedAlternateMessage, rootAttributValue, New Object() {BuildTextGroupName(strShortText, strLongtextBuffer)})
														End Try
														Exit Select

													Case Else
														Try
															txtBuffer = textBuilderRTF.GetElemFromCollection()
														Catch
															_notifier.ReportError(MessageFormatter.MessageCode.CheckedAlternateMessage, rootAttributValue, New Object() {BuildTextGroupName(strShortText, strLongtextBuffer)})
														End Try
														Exit Select
												End Select

												If txtBuffer.Length > 0 Then
													newOutput.WriteString(txtBuffer)
												End If

												newOutput.WriteEndElement()

											Else
												newOutput.WriteEndElement()
											End If

											' The reader already stands on the next node, so the
											' next Read is skipped.
											startReading = False
											Exit Select

										Case Else
											' A non-empty element here is closed later by its
											' EndElement; an empty one gets none, so it is closed
											' now.
											If srcReload.IsEmptyElement Then
												newOutput.WriteEndElement()
											End If
											Exit Select

									End Select
									Exit Select


								Case XmlNodeType.Text
									newOutput.WriteString(srcReload.Value)
									Exit Select


								Case XmlNodeType.EndElement
									If Not isElement Then
										newOutput.WriteFullEndElement()
									End If
									isElement = False
									Exit Select


								Case XmlNodeType.XmlDeclaration
									Exit Select


								Case XmlNodeType.Comment
									newOutput.WriteComment(srcReload.Value)
									Exit Select


								Case XmlNodeType.ProcessingInstruction
									newOutput.WriteProcessingInstruction(srcReload.Name, srcReload.Value)
									Exit Select


								Case XmlNodeType.SignificantWhitespace
									newOutput.WriteWhitespace(srcReload.Value)
									Exit Select

							End Select
						End While

					Catch
						SetTMLProgressChanged(xmlTML, newOutput, "Fehler beim Encoding > TML Output unvollständig.")
						Throw
					Finally
						newOutput.Flush()
						newOutput.Close()
					End Try

				End Using
				srcReload.Close()
			End Using

			' The count covers only the first pass, so a record is not counted twice.
			log.DebugFormat("Gesamtzahl Datensätze: {0}", itemCount.ToString())

			Return xmlTML

		Catch ex As Exception
			log.Warn(ex)
			Return Nothing
		End Try
	End Function


	''' <summary>
	''' Reads the whole element at the reader, writes its concatenated text into the start tag the
	''' caller already opened, closes it and returns the text. It clears startReading because the
	''' reader now stands on the next node. On failure it logs the error and returns an empty
	''' string.
	''' </summary>
	Private Function TMLUpdateAttribute(srcReader As XmlReader, trgWriter As XmlWriter, ByRef startReading As Boolean) As String
		Try
			Dim xElem = DirectCast(XNode.ReadFrom(srcReader), XElement)
			startReading = False
			Dim strValue As String = xElem.Value
			If strValue.Length > 0 Then
				trgWriter.WriteString(strValue)
			End If
			trgWriter.WriteEndElement()
			Return strValue

		Catch ex As Exception
			log.Debug(ex)
			Return String.Empty
		End Try
	End Function


	''' <summary>
	''' Looks up the item type's long name from the long-text value and appends the short text after
	''' a space, so "X" and "Y" give "X Y". A failed lookup gives an empty string.
	''' </summary>
	Private Function BuildTextGroupName(strAlpTextBuffer As String, strLongtextBuffer As String) As String

		Try
			Dim name As String = (DirectCast(_plugin, PrileTix.Contracts.INotifier)).Core.GAEB.GetItemTypeLongName(strLongtextBuffer)

			If strAlpTextBuffer.Length > 0 Then
				name = name & " " & strAlpTextBuffer
			End If

			Return name

		Catch ex As Exception
			log.Warn(ex)
			Return String.Empty
		End Try
	End Function

	''' <summary>
	''' Wraps the element's markup in an xhtml root and lets the ANSI converter fill strTextReturn
	''' by reference. On error the error is logged and the empty string is returned.
	''' </summary>
	Private Function ParseTMLText(xmlTML As XElement) As String
		Dim strTextReturn As String = String.Empty

		Try
			Dim targetNode = String.Format("<xhtml>{0}</xhtml>", xmlTML.ToString())
			_tcANSI.FromXHTML(targetNode, strTextReturn)

		Catch ex As Exception
			log.Warn(ex)
		End Try

		Return strTextReturn
	End Function


	''' <summary>
	''' Does the same as ParseTMLText, with the RTF converter.
	''' </summary>
	Private Function ParseRTFTMLText(xmlTML As XElement) As String
		Dim strTextReturn As String = String.Empty

		Try
			Dim targetNode = String.Format("<xhtml>{0}</xhtml>", xmlTML.ToString())
			_tcRTF.FromXHTML(targetNode, strTextReturn)

		Catch ex As Exception
			log.Warn(ex)
		End Try

		Return strTextReturn
	End Function

#End Region


#Region "DataMethods"

	''' <summary>
	''' Asks the image extractor for a file from the qty element. If the path is non-empty, it fills
	''' the catalog's itemlist template with that path in its first qty and a fixed marker in its
	''' first rpinfo. Otherwise, or on error, it returns Nothing.
	''' </summary>
	Private Function QUAddEmptyQt(eqt As XElement) As XElement
		Try
			Dim delimiter = _delim.ExtractImage(eqt)
			Dim crString As String = delimiter.FullName
			If crString.Length > 0 Then
				Dim TMLText As XElement = _importObj.TMLSupport.Catalog.GetTemplateObject("itemlist")
				' The template is searched without a namespace, unlike the source lookups that use
				' _ns.
				XElementExtensions.SetFirstValue(TMLText.Descendants("qty"), crString)
				XElementExtensions.SetFirstValue(TMLText.Descendants("rpinfo"), "g803_QT_TMLText")

				Return TMLText
			End If

		Catch ex As Exception
			log.DebugFormat(StringTable.GetString(-1602951263), ex)
		End Try
		Return Nothing
	End Function

	''' <summary>
	''' Edits the block in place and returns the same element. An exception, such as a flowline
	''' without a Page or TextKey attribute, is logged, and any edits already made are kept.
	''' </summary>
	Private Function TMLUpdateText(oXmlTML As XElement) As XElement
		Try
			Dim textNodeString = oXmlTML.ToString().ToLower()
			Dim emptyelem, shorttext, laxtext As XElement

			Dim updateText = From el As XElement In oXmlTML.Descendants()
				  Where el.Name.LocalName = "flowline"

			For Each elem As XElement In updateText
				' The page number and the TextKey label are inserted at the front of the first
				' target text. Any key other than IND_EP gets the same label as IND_EZ.
				Dim preString As String = String.Format("<p>{0}</p>", elem.Attribute("Page").Value)
				Dim suffixString As String = String.Empty
				Dim currentAttValue As String = elem.Attribute("TextKey").Value

				Select Case currentAttValue
					Case "IND_EZ"
						suffixString = "<p>Ez:</p>"
						Exit Select

					Case "IND_EP"
						suffixString = "<p>Einheitspreisvereinbarung:</p>"
						Exit Select

					Case Else
						suffixString = "<p>Ez:</p>"
						Exit Select
				End Select

				emptyelem = Nothing
				shorttext = Nothing
				laxtext = Nothing

				Dim actName As String = "<leertext />"

				emptyelem = (From sub_el As XElement In elem.Descendants()
							Where sub_el.Name.LocalName = StringTable.GetString(-1602951513)).FirstOrDefault()

				If Not emptyelem Is Nothing Then
					' A target without descendants gets a placeholder element, so First() and
					' Last() below always find one.
					If emptyelem.Descendants().Count = 0 Then
						emptyelem.Add(XElement.Parse(actName))
					End If
					shorttext = emptyelem.Descendants().First()
					shorttext.Value = StringTable.GetString(-1602951478) & suffixString & preString & StringTable.GetString(-1602951486) & shorttext.Value
				End If

				emptyelem = (From sub_el As XElement In elem.Descendants()
						Where sub_el.Name.LocalName = StringTable.GetString(-1602951542)).FirstOrDefault()

				If Not emptyelem Is Nothing Then
					If emptyelem.Descendants().Count = 0 Then
						emptyelem.Add(XElement.Parse(actName))
					End If
					shorttext = emptyelem.Descendants().First()
					shorttext.Value = StringTable.GetString(-1602951478) & shorttext.Value
					' Closes the text at the last element with this name under the flowline, which
					' may differ from the first one that was prefixed.
					laxtext = (From sub_el As XElement In elem.Descendants()
						Where sub_el.Name.LocalName = StringTable.GetString(-1602951542)).Last()
					laxtext.Value = laxtext.Value & "</p>"
				End If

				emptyelem = (From sub_el As XElement In elem.Descendants()
						Where sub_el.Name.LocalName = StringTable.GetString(-1602951526)).FirstOrDefault()

				If Not emptyelem Is Nothing Then
					If emptyelem.Descendants().Count = 0 Then
						emptyelem.Add(XElement.Parse(actName))
					End If
					laxtext = emptyelem.Descendants().Last()
					laxtext.Value = laxtext.Value & "</p>"
				End If

			Next
			Return oXmlTML

		Catch ex As Exception
			log.Warn(ex)
		End Try

		Return oXmlTML
	End Function

	Private Sub SetTMLProgressChanged(ByVal xmlTML As ITMLOutput, xmlWriter As XmlWriter, de As String)

	End Sub

#End Region

End Class
