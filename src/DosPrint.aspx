<%@ Page Language="C#" AutoEventWireup="false" Inherits="Pharmacy_DosPrint" %>
