<%@ Page Language="C#" AutoEventWireup="false" Codebehind="Download.aspx.cs" Inherits="PowUploadCS.Download" %>
